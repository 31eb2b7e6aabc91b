''' <exclude />
Public Class SnapshotError
    ''' <summary>
    ''' ERROR_TYPE is the category passed to displayError; the other constants are its codes.
    ''' </summary>
    Public Const ERROR_TYPE As String = "snapshot_error"
    Public Const UNKNOWN As String = "UNKNOWN"
    Public Const UPLOAD_IMAGE As String = "UPLOAD_IMAGE"
    Public Const AUTONAME_EMPTY As String = "AUTONAME_EMPTY"

End Class
