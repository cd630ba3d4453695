' Finds which names from a comma-separated candidate list exist in the display texts of
' Infragistics value lists, and records which table model the database uses for contact types and
' directions. SetTypeDir_Model and GetTableName search the form's vlDbTables list, while
' GetFieldName, GetValuedName and GetValuedID search whichever list they are given. Each lookup
' returns an empty string when nothing matches.
Partial Public Class frmOptions

    Inherits System.Windows.Forms.Form

#Region " Variables "
#End Region

    Private Sub SetTypeDir_Model()
        'Prüft ob die aktuellen Tabellennamen eindeutig sind für die 
        'ContactDetail-Type- und Direction-Tabellen.
        Dim TypeDir_Model As Integer = 1
        ' Both name groups add to this one counter. So "TYP" together with "DirectionTypes" gives
        ' 2, just as "TYP" with "ContactTypes" does, and the loop stops as soon as a second match
        ' appears.
        Dim nTimes As Integer = 0
        For t As Integer = 0 To vlDbTables.ValueListItems.Count - 1
            Select Case vlDbTables.ValueListItems(t).DisplayText
                Case "TYP", "zTYP", "ActivityTypes", "ContactTypes"
                    nTimes += 1
                Case "RICHTUNGEN", "RICHTUNGSARTEN", "DirectionTypes"
                    nTimes += 1
            End Select
            'So wie es aussieht haben wir mehrere Tabellen mit gleichem Inhalt:
            If nTimes > 1 Then Exit For
        Next t
        ' The model stays 1 when at most one matching table is listed. It becomes 0 when two or
        ' more are listed, for example "ActivityTypes" and "RICHTUNGEN".
        If nTimes > 1 Then TypeDir_Model = 0

        'Verwendetes Model merken:
        objConnector.Settings.TypDirModel = TypeDir_Model
    End Sub
    'Überprüft, ob eine der in <PossibleNames> aufgelisteten Tabellennamen
    'in unserer DB vorhanden sind und gibt den Erstbesten Treffer zurück.
    Private Function GetTableName(ByVal PossibleNames As String) As String
        Dim strTableName As String = String.Empty
        ' The order of the candidates sets their priority. The first candidate present in the list
        ' wins, whatever its position in vlDbTables. Parts are not trimmed, so "TYP, zTYP" looks
        ' for " zTYP" with a leading space.
        Dim aNames() As String = Split(PossibleNames, ",")
        For n As Integer = aNames.GetLowerBound(0) To aNames.GetUpperBound(0)
            For t As Integer = 0 To vlDbTables.ValueListItems.Count - 1
                If vlDbTables.ValueListItems(t).DisplayText = aNames(n) Then
                    strTableName = aNames(n)
                    Exit For
                End If
            Next t
            ' An empty result means the current candidate was not found, so the search goes on to
            ' the next name.
            If strTableName.Length > 0 Then Exit For
        Next n
        Return strTableName
    End Function

    'Überprüft, ob ein Tabellenfeld der in <PossibleNames> vorhanden ist.
    Private Function GetFieldName(ByVal vl As Infragistics.Win.ValueList, ByVal PossibleNames As String) As String
        Dim strFieldName As String = String.Empty
        Dim aNames() As String = Split(PossibleNames, ",")
        For n As Integer = aNames.GetLowerBound(0) To aNames.GetUpperBound(0)
            For t As Integer = 0 To vl.ValueListItems.Count - 1
                If vl.ValueListItems(t).DisplayText = aNames(n) Then
                    strFieldName = aNames(n)
                    Exit For
                End If
            Next t
            If strFieldName.Length > 0 Then Exit For
        Next n
        Return strFieldName
    End Function
    ''' <summary>
    ''' Works like GetFieldName: it returns the first candidate found in the given list's display
    ''' texts.
    ''' </summary>
    Private Function GetValuedName(ByVal vl As Infragistics.Win.ValueList, ByVal PossibleNames As String) As String
        Dim strValueName As String = String.Empty
        Dim aNames() As String = Split(PossibleNames, ",")
        For n As Integer = aNames.GetLowerBound(0) To aNames.GetUpperBound(0)
            For t As Integer = 0 To vl.ValueListItems.Count - 1
                If vl.ValueListItems(t).DisplayText = aNames(n) Then
                    strValueName = aNames(n)
                    Exit For
                End If
            Next t
            If strValueName.Length > 0 Then Exit For
        Next n
        Return strValueName
    End Function

    'Spezielle Methode für die Suche nach Tabellen Codes.
    Private Function GetValuedID(ByVal vl As Infragistics.Win.ValueList, ByVal ValueName As String) As String
        Dim strValueID As String = String.Empty
        For t As Integer = 0 To vl.ValueListItems.Count - 1
            If vl.ValueListItems(t).DisplayText = ValueName Then
                ' Only the first item with a matching display text is used. Its DataValue, not its
                ' text, becomes the result.
                strValueID = CStr(vl.ValueListItems(t).DataValue)
                Exit For
            End If
        Next t
        Return strValueID
    End Function



End Class
