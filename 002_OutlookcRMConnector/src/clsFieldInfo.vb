''' <summary>
''' Holds a column's name, length and type name; Length starts at 0.
''' </summary>
Public Class clsFieldInfo

    Public Name As String = String.Empty
    Public Length As Integer = Nothing
    Public Type As String = String.Empty

End Class
