' Handles the property grid's custom-button clicks: path entries open a folder browser whose
' chosen path is written back into the grid under the same ID, and the mail-view entry runs
' CreateMailView instead.
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    '************************************************************************************************
    Private Sub objPropertyGrid_CustomButton_Clicked(ByVal ID As String) Handles objPropertyGrid.CustomButton_Clicked
        Dim strDescription As String = String.Empty
        Dim lngRootFolder As Integer = 0
        ' Cleared only for CreateMailView, so that action skips the dialog; an unmatched ID keeps
        ' it True and opens the dialog with an empty description and root 0.
        Dim blnCanSet As Boolean = True
        Select Case ID
            Case "LogPath"
                strDescription = GetCultureString("001031")
                lngRootFolder = 0
            Case "DumpPath_Net"
                strDescription = GetCultureString("001032")
                lngRootFolder = 0
            Case "DumpPath_Loc"
                strDescription = GetCultureString("001033")
                ' Cast to Environment.SpecialFolder, 17 is MyComputer, so local paths browse from
                ' the drive list, while 0 starts at the Desktop.
                lngRootFolder = 17
            Case "PicturePath_Net"
                strDescription = GetCultureString("001034")
                lngRootFolder = 0
            Case "PicturePath_Loc"
                strDescription = GetCultureString("001035")
                lngRootFolder = 17
            Case "CreateMailView"
                blnCanSet = False
                CreateMailView()
        End Select
        If blnCanSet = True Then
            With FolderBrowserDialog1
                .Description = strDescription
                .RootFolder = CType(lngRootFolder, Environment.SpecialFolder)
                If .ShowDialog() = DialogResult.OK Then
                    ' Only an OK result writes the path back; cancelling leaves the grid value
                    ' unchanged.
                    objPropertyGrid.SetValue(ID, .SelectedPath)
                End If
            End With
        End If
    End Sub

End Class
