''' <summary>
''' Holds the settings of one SQL command parameter as plain public fields. By default the type is
''' Variant, the direction is Input, the parameter is nullable and source column null mapping is on.
''' </summary>
Public Class clsSQL_Parameter

    Public ParameterName As String = String.Empty
    Public SourceColumn As String = String.Empty
    Public SourceColumnNullMapping As Boolean = True
    Public SqlDbType As Data.SqlDbType = Data.SqlDbType.Variant
    Public UdtTypeName As String = String.Empty
    Public Direction As ParameterDirection = ParameterDirection.Input
    Public IsNullable As Boolean = True
    Public Size As Integer
    Public Precision As Byte
    Public Value As Object = Nothing
    Public SqlValue As Object = Nothing

End Class
