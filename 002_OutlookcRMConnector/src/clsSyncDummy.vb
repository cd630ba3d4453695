''' <summary>
''' Holds the folder settings object passed to the constructor, plus two user ID strings that start
''' empty.
''' </summary>
Public Class clsSyncDummy
    Public objFolderSettings As clsFolderSettings = Nothing
    Public UserID_C As String = String.Empty
    Public UserID_P As String = String.Empty
    Sub New(ByRef FolderSettings As clsFolderSettings)
        objFolderSettings = FolderSettings
    End Sub

End Class
