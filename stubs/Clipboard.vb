' STAND-IN for the clipboard's Windows behaviour under Mono: with nothing on the X clipboard, Mono's
' Clipboard.GetDataObject returns Nothing where Windows returns an empty data object. CaptureTools'
' unqualified Clipboard finds this class in namespace Projector before the imported one; it hands on.
Public Class Clipboard
    Public Shared Function GetDataObject() As IDataObject
        Return If(Global.System.Windows.Forms.Clipboard.GetDataObject(), New DataObject())
    End Function

    Public Shared Sub SetDataObject(ByVal data As Object)
        Global.System.Windows.Forms.Clipboard.SetDataObject(data)
    End Sub
End Class
