''' <summary>
''' Holds display settings for one toolbar control, and Clear puts every field back to the values
''' its initializer gives.
''' </summary>
Public Class clsToolbarCtrlSettings
    Public Caption As String = String.Empty
    Public Visible As Boolean = True
    Public BeginGroup As Boolean = False
    Public Style As Integer = 0
    Public ShortcutText As String = String.Empty
    Public Image As Integer = 0

    Public Sub Clear()
        Caption = ""
        Visible = True
        BeginGroup = False
        Style = 0
        ShortcutText = ""
        Image = 0
    End Sub

End Class
