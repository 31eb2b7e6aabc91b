' STAND-IN for op4.exe, the screen-sharing engine, which can't be had here. It takes startOP's one
' argument of ';' fields and prints them, shows the window "Projector Tray Icon<roomID>" that
' sendMsgToOP looks for, tells the Projector it is ready (WM_USER+11), reports moves (WM_USER+10)
' and resizes (WM_USER+9) of a projected window and when its top-level window loses (WM_USER+6) and
' regains (WM_USER+7) the input focus, prints each message it takes, and closes on 16.
Module Op4
    Public Const WM_USER As Integer = &H400
    Public Const SET_ERROR As Integer = 1037

    Public Structure RECT
        Dim left As Integer
        Dim top As Integer
        Dim right As Integer
        Dim bottom As Integer
    End Structure

    Public Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Long, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Long
    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Long
    Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Public Declare Function IsChild Lib "user32" (ByVal hWndParent As IntPtr, ByVal hwnd As IntPtr) As Long

    Public Sub Main(ByVal args() As String)
        Dim fields() As String = String.Join(" ", args).Split(";"c)
        For i As Integer = 0 To fields.Length - 1
            Console.WriteLine("op4 field " & (i + 1) & ": " & fields(i))
        Next
        Application.Run(New Engine(fields))
    End Sub

    Public Class Engine
        Inherits Form

        Private projector As IntPtr
        ''' <summary>
        ''' The projected window (projectFS 0), else zero.
        ''' </summary>
        Private watched As IntPtr
        Private lastRect As RECT
        Private inFocus As Boolean
        Private WithEvents watch As New Timer()

        Public Sub New(ByVal fields() As String)
            Text = "Projector Tray Icon" & fields(0)
            projector = New IntPtr(CLng(fields(1)))
            If fields(11) = "0" Then follow(New IntPtr(CLng(fields(12))))
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            ClientSize = New Drawing.Size(160, 20)
            Location = New Drawing.Point(Screen.PrimaryScreen.Bounds.Right - 170, Screen.PrimaryScreen.Bounds.Bottom - 50)
        End Sub

        Private Sub follow(ByVal hwnd As IntPtr)
            watched = hwnd
            inFocus = True
            GetWindowRect(watched, lastRect)
        End Sub

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            PostMessage(projector, WM_USER + 11, IntPtr.Zero, IntPtr.Zero)
            watch.Interval = 100
            watch.Start()
        End Sub

        Private Sub watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watch.Tick
            If watched = IntPtr.Zero Then Return
            Dim r As RECT
            If GetWindowRect(watched, r) = 0 Then Return
            If r.right - r.left <> lastRect.right - lastRect.left Or r.bottom - r.top <> lastRect.bottom - lastRect.top Then
                PostMessage(projector, WM_USER + 9, IntPtr.Zero, IntPtr.Zero)
            ElseIf r.left <> lastRect.left Or r.top <> lastRect.top Then
                PostMessage(projector, WM_USER + 10, IntPtr.Zero, IntPtr.Zero)
            End If
            lastRect = r
            Dim foreground As IntPtr = GetForegroundWindow()
            If inFocus <> (foreground = watched OrElse IsChild(foreground, watched) <> 0) Then
                inFocus = Not inFocus
                PostMessage(projector, If(inFocus, WM_USER + 7, WM_USER + 6), IntPtr.Zero, IntPtr.Zero)
            End If
        End Sub

        ''' <summary>
        ''' 1029 and 1036 retarget to the window in wParam; 1030 and 1031 to a monitor or the screen.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            Select Case m.Msg
                Case 16, 1029, 1030, 1031, 1036, SET_ERROR
                    Console.WriteLine("op4 message " & m.Msg & " " & m.WParam.ToInt64())
                    Console.Out.Flush()
            End Select
            If m.Msg = 1029 Or m.Msg = 1036 Then
                follow(m.WParam)
            ElseIf m.Msg = 1030 Or m.Msg = 1031 Then
                watched = IntPtr.Zero
            End If
            MyBase.WndProc(m)
        End Sub
    End Class
End Module
