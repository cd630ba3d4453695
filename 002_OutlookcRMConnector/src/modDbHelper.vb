Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Hilfen für SQL-Befehle: Schreibweise von Tabellen- und Feldnamen, wie sie die übrigen Dateien
''' direkt im Text bilden (Feld "[Name]", Tabelle "[dbo].[Name]"), und Befehle, deren Werte als
''' Parameter übergeben werden, auf einer Verbindung der aktuellen Datenbank (objConnector.objDb).
''' </summary>
Public Module modDbHelper

#Region "Names"

    ''' <summary>
    ''' Feldname in eckigen Klammern, z. B. "Betreff" -> "[Betreff]". Ein schon geklammerter Name
    ''' bleibt, wie er ist; eine "]" im Namen wird verdoppelt.
    ''' </summary>
    Public Function ToFieldBracket(ByVal FieldName As String) As String
        Dim strName As String = IsNullOrNothing(FieldName, "").ToString.Trim
        If strName.StartsWith("[") AndAlso strName.EndsWith("]") Then Return strName
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Tabellenname mit Schema, z. B. "PERSONEN" -> "[dbo].[PERSONEN]". Ein Name mit Schema
    ''' ("xy.PERSONEN") wird teilweise geklammert, ein schon geklammerter bleibt.
    ''' </summary>
    Public Function ToTableBracket(ByVal TableName As String) As String
        Dim strName As String = IsNullOrNothing(TableName, "").ToString.Trim
        If strName.StartsWith("[") AndAlso strName.EndsWith("]") Then
            If strName.Contains("].[") Then Return strName
            Return "[dbo]." & strName
        End If
        Dim intDot As Integer = strName.IndexOf(".")
        If intDot > 0 Then
            Return ToFieldBracket(strName.Substring(0, intDot)) & "." & ToFieldBracket(strName.Substring(intDot + 1))
        End If
        Return "[dbo]." & ToFieldBracket(strName)
    End Function

#End Region

#Region "Parameters"

    ''' <summary>
    ''' Parameter für einen Wert. Mit Tabelle und Feld wird der Wert in den Typ der Spalte gebracht
    ''' (uniqueidentifier, Datum, Zahl, Bit); ein leerer oder nicht passender Wert wird NULL.
    ''' </summary>
    Public Function GetSQLParameter(ByVal Name As String, ByVal Value As Object, Optional ByVal TableName As String = "", Optional ByVal FieldName As String = "") As SqlParameter
        Dim objValue As Object = IIf(Value Is Nothing, DBNull.Value, Value)

        If TableName.Length > 0 AndAlso FieldName.Length > 0 AndAlso objValue IsNot DBNull.Value Then
            Dim strType As String = String.Empty
            Try
                strType = objConnector.objDb.FieldType(TableName, FieldName.Replace("[", "").Replace("]", "")).ToLower
            Catch
            End Try
            Select Case strType
                Case "uniqueidentifier"
                    Dim guidValue As Guid
                    If TypeOf objValue Is Guid Then
                    ElseIf Guid.TryParse(objValue.ToString.Trim, guidValue) Then
                        objValue = guidValue
                    Else
                        objValue = DBNull.Value
                    End If
                Case "date", "datetime", "datetime2", "smalldatetime"
                    If IsDate(objValue) Then objValue = CDate(objValue) Else objValue = DBNull.Value
                Case "bigint", "int", "smallint", "tinyint"
                    If IsNumeric(objValue) Then objValue = CLng(objValue) Else objValue = DBNull.Value
                Case "decimal", "float", "money", "real", "smallmoney", "numeric"
                    If IsNumeric(objValue) Then objValue = CDbl(objValue) Else objValue = DBNull.Value
                Case "bit"
                    objValue = CBool(objValue)
                Case "char", "varchar", "nchar", "nvarchar", "text", "ntext"
                    objValue = objValue.ToString
                    ' Auf die Spaltenbreite kürzen, wie GetSQLValue es tut
                    Dim intSize As Integer = 0
                    Try
                        intSize = objConnector.objDb.FieldSize(TableName, FieldName.Replace("[", "").Replace("]", ""))
                    Catch
                    End Try
                    If intSize > 0 AndAlso objValue.ToString.Length > intSize Then objValue = objValue.ToString.Substring(0, intSize)
            End Select
        End If

        Return New SqlParameter(Name, objValue)
    End Function

    ''' <summary>
    ''' Führt eine Abfrage mit Parametern aus und liefert die Zeilen; bei einem Fehler Nothing.
    ''' </summary>
    Public Function GetDataTable(ByVal SQL As String, ByVal ParamArray Parameters() As SqlParameter) As DataTable
        Dim dtResult As DataTable = Nothing
        Dim objConnection As clsSQL_Connection = Nothing

        Try
            objConnection = objConnector.objDb.Get_Connection()
            If objConnection.Connect() Then
                objLogger.Write("Executing query = " & SQL, UNI_Logger.Log.UNILOG_MSGLEVEL.Detail, "modDbHelper", "GetDataTable", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Using objCommand As New SqlCommand(SQL, objConnection.Connection)
                    If Parameters IsNot Nothing Then objCommand.Parameters.AddRange(Parameters)
                    Using objAdapter As New SqlDataAdapter(objCommand)
                        dtResult = New DataTable
                        objAdapter.Fill(dtResult)
                    End Using
                    objCommand.Parameters.Clear()
                End Using
            End If
        Catch ex As Exception
            dtResult = Nothing
            objLogger.Write(ex.Message & " (Command = '" & SQL & "')", UNI_Logger.Log.UNILOG_MSGLEVEL.Error, "modDbHelper", "GetDataTable", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
            If objConnection IsNot Nothing Then objConnection.Dispose()
        End Try

        Return dtResult
    End Function

    ''' <summary>
    ''' Führt einen Befehl mit Parametern aus; False bei einem Fehler (wird protokolliert).
    ''' </summary>
    Public Function ExecuteSQL(ByVal SQL As String, ByVal ParamArray Parameters() As SqlParameter) As Boolean
        Dim bolResult As Boolean = False
        Dim objConnection As clsSQL_Connection = Nothing

        Try
            objConnection = objConnector.objDb.Get_Connection()
            If objConnection.Connect() Then
                objLogger.Write("Executing command = " & SQL, UNI_Logger.Log.UNILOG_MSGLEVEL.Detail, "modDbHelper", "ExecuteSQL", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Using objCommand As New SqlCommand(SQL, objConnection.Connection)
                    If Parameters IsNot Nothing Then objCommand.Parameters.AddRange(Parameters)
                    objCommand.ExecuteNonQuery()
                    bolResult = True
                    objCommand.Parameters.Clear()
                End Using
            End If
        Catch ex As Exception
            bolResult = False
            objLogger.Write(ex.Message & " (Command = '" & SQL & "')", UNI_Logger.Log.UNILOG_MSGLEVEL.Error, "modDbHelper", "ExecuteSQL", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
            If objConnection IsNot Nothing Then objConnection.Dispose()
        End Try

        Return bolResult
    End Function

#End Region

End Module
