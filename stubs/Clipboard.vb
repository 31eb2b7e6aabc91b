' STAND-IN for the clipboard's Windows behaviour under Mono. With nothing on the X clipboard, Mono's
' Clipboard.GetDataObject returns Nothing where Windows returns an empty data object, and Mono's X
' clipboard can't hold a bitmap at all, so a bitmap put on it is kept here in process and returned
' until the next SetDataObject replaces it. CaptureTools' unqualified Clipboard finds this class in
' namespace Projector before the imported one; everything else is handed on.
Public Class Clipboard
    Private Shared bitmap As Bitmap

    Public Shared Function GetDataObject() As IDataObject
        If bitmap IsNot Nothing Then Return New DataObject(bitmap)
        Return If(Global.System.Windows.Forms.Clipboard.GetDataObject(), New DataObject())
    End Function

    Public Shared Sub SetDataObject(ByVal data As Object)
        bitmap = TryCast(data, Bitmap)
        If bitmap Is Nothing Then Global.System.Windows.Forms.Clipboard.SetDataObject(data)
    End Sub
End Class
