Option Explicit On

Imports UNI_Logger

''' <summary>
''' Ablage- und Synchronisationseinstellungen eines Outlook-Ordners. Sie stehen in der
''' Registry-Sektion FLDR_&lt;EntryID&gt;, die clsSettings verwaltet (FolderEntry, GetOLFolderKeys,
''' OLFolder_Remove). Beim Erzeugen werden die gespeicherten Werte gelesen; Änderungen bleiben im
''' Objekt, bis Save sie unter Folder_ID schreibt. Ein Objekt mit leerer ID (Ordner noch nicht
''' konfiguriert) liefert nur Vorgabewerte, bis Folder_ID gesetzt und gespeichert wird.
''' </summary>
Public Class clsFolderSettings

#Region "Properties"

    ''' <summary>
    ''' Vorgabewerte der Schlüssel, die kein gespeicherter Wert überdeckt. Zahlenwerte sind "0":
    ''' bei den Modus-Schlüsseln bedeutet 0 "nicht gesetzt", die Eigenschaftenseiten setzen dann
    ''' ihre eigene Vorgabe. Texte sind leer.
    ''' </summary>
    Private Shared ReadOnly dctDefaults As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"IncludeFolder", "0"},
        {"Mode", "0"},
        {"SyncMode", "0"},
        {"cRMSyncMode", "0"},
        {"ToMode", "0"},
        {"CategoryMode", "0"},
        {"cRMReadOnly", "0"},
        {"DeleteTocRM", "0"},
        {"UseCategories", "0"},
        {"ForceCategories", "0"},
        {"IsDefaultSyncFolder", "0"},
        {"AutoContact", "0"},
        {"AutoEmployee", "0"},
        {"NoEmployeeAssignment", "0"},
        {"UniqueDump", "0"},
        {"Distribution", ""},
        {"DefaultState", ""},
        {"FolderType", ""},
        {"FolderPath", ""},
        {"FolderName", ""}
    }

    ' Ordner-ID, unter der gespeichert wird, und die ID, unter der gelesen wurde
    Private strFolderID As String = String.Empty
    Private strLoadedFolderID As String = String.Empty
    ' Die Sektion FLDR_<ID> war beim Lesen vorhanden
    Private bolSectionExists As Boolean = False
    ' Schlüssel, Wert
    Private dctValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' EntryID des Ordners. Wird sie geändert, schreibt Save die Einstellungen unter der neuen ID.
    ''' </summary>
    Public Property Folder_ID As String
        Get
            Return strFolderID
        End Get
        Set(ByVal value As String)
            strFolderID = IsNullOrNothing(value, "").ToString.Trim
        End Set
    End Property

    ''' <summary>
    ''' Wert eines Schlüssels: der geänderte oder gelesene Wert, sonst der Vorgabewert, sonst "".
    ''' </summary>
    Default Public Property Item(ByVal Key As String) As String
        Get
            Dim strValue As String = Nothing

            If dctValues.TryGetValue(Key, strValue) Then Return strValue

            ' Nicht in der Benutzersektion: FolderEntry liest auch den Wert einer passenden Vorlage.
            ' Nur für eine vorhandene Sektion, denn das Lesen legt eine fehlende Sektion an.
            If bolSectionExists AndAlso objConnector IsNot Nothing AndAlso objConnector.Settings IsNot Nothing Then
                strValue = objConnector.Settings.FolderEntry(strLoadedFolderID, Key)
                If strValue.Length > 0 Then
                    dctValues(Key) = strValue
                    Return strValue
                End If
            End If

            If dctDefaults.TryGetValue(Key, strValue) Then Return strValue

            Return String.Empty
        End Get
        Set(ByVal value As String)
            dctValues(Key) = IsNullOrNothing(value, "").ToString
        End Set
    End Property

    ''' <summary>
    ''' Wie Item (von den Eigenschaftenseiten benutzt).
    ''' </summary>
    Public Property Value(ByVal Key As String) As String
        Get
            Return Me.Item(Key)
        End Get
        Set(ByVal value As String)
            Me.Item(Key) = value
        End Set
    End Property

    ''' <summary>
    ''' Wie Item (spät gebunden aus clsContact_cRM benutzt).
    ''' </summary>
    Public Property Entry(ByVal Key As String) As String
        Get
            Return Me.Item(Key)
        End Get
        Set(ByVal value As String)
            Me.Item(Key) = value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <param name="FolderEntryID">EntryID des Ordners; "" für einen noch nicht konfigurierten Ordner</param>
    Public Sub New(ByVal FolderEntryID As String)
        strFolderID = IsNullOrNothing(FolderEntryID, "").ToString.Trim
        strLoadedFolderID = strFolderID

        If strFolderID.Length > 0 Then
            Try
                If objConnector IsNot Nothing AndAlso objConnector.Settings IsNot Nothing Then
                    Dim strKeys() As String = objConnector.Settings.GetOLFolderKeys(strFolderID)
                    If strKeys IsNot Nothing Then
                        bolSectionExists = True
                        For Each strKey As String In strKeys
                            If strKey.Length > 0 Then dctValues(strKey) = objConnector.Settings.FolderEntry(strFolderID, strKey)
                        Next
                    End If
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Schreibt alle Werte in die Sektion FLDR_&lt;Folder_ID&gt;. Wurde Folder_ID gegenüber der
    ''' gelesenen ID geändert, wird die alte Sektion danach entfernt (die Einstellungen ziehen um).
    ''' Ohne Folder_ID wird nichts gespeichert.
    ''' </summary>
    Public Function Save() As Boolean
        Dim bolResult As Boolean = False

        If strFolderID.Length = 0 Then
            objLogger.Write("Folder settings without folder ID can't be saved", Log.UNILOG_MSGLEVEL.Warning, "clsFolderSettings", "Save", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Return bolResult
        End If
        If objConnector Is Nothing OrElse objConnector.Settings Is Nothing Then Return bolResult

        Try
            With objConnector.Settings
                ' Beim Umzug zuerst die gespeicherten Werte der alten Sektion übernehmen
                If strLoadedFolderID.Length > 0 AndAlso strLoadedFolderID <> strFolderID Then
                    Dim strKeys() As String = .GetOLFolderKeys(strLoadedFolderID)
                    If strKeys IsNot Nothing Then
                        For Each strKey As String In strKeys
                            If strKey.Length > 0 AndAlso Not dctValues.ContainsKey(strKey) Then dctValues(strKey) = .FolderEntry(strLoadedFolderID, strKey)
                        Next
                    End If
                End If

                ' IncludeFolder zuletzt: FolderEntry meldet dessen Änderung (FolderWatchChanged), und
                ' die Empfänger sollen dann die übrigen Werte schon vorfinden.
                For Each kvp As KeyValuePair(Of String, String) In dctValues
                    If String.Compare(kvp.Key, "IncludeFolder", True) <> 0 Then .FolderEntry(strFolderID, kvp.Key) = kvp.Value
                Next
                If dctValues.ContainsKey("IncludeFolder") Then .FolderEntry(strFolderID, "IncludeFolder") = dctValues("IncludeFolder")

                If strLoadedFolderID.Length > 0 AndAlso strLoadedFolderID <> strFolderID Then
                    .OLFolder_Remove(strLoadedFolderID)
                End If
            End With
            strLoadedFolderID = strFolderID
            bolSectionExists = True
            bolResult = True

            objLogger.Write("Settings of folder '" & Me.Item("FolderName") & "' saved", Log.UNILOG_MSGLEVEL.Detail, "clsFolderSettings", "Save", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return bolResult
    End Function

#End Region

End Class
