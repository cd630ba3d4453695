Option Strict Off
Option Explicit On

Imports AddinExpress.MSO
Imports UNI_Logger.Log
Imports System.Reflection

''' <summary>
''' Überwacht die Elemente eines Abgleich-Ordners (WatchDogs) und stellt für jedes neue, geänderte
''' oder gelöschte Element ein Ereignis in den Ereignispuffer:
''' "0|Datentyp|Aktion|Ordner-ID|EntryID|SID".
''' Outlook meldet beim Löschen nicht, welches Element entfernt wurde. Deshalb merkt sich das
''' Objekt die mit dem cRM verknüpften Elemente (EntryID -> Ordner, Typ, cRMSID) und sucht beim
''' Löschen die fehlenden; die SID steht dann im letzten Feld (OL_Deleted braucht sie).
''' Mails werden nur beim Hinzufügen gemeldet (sie werden nur abgelegt, nie geändert/gelöscht).
''' </summary>
Public Class clsEvents_Items

    Inherits ADXOutlookItemsEvents

    ' EntryID -> {Ordner-ID, Datentyp, cRM-SID}
    Private ReadOnly dctLinkedItems As New Dictionary(Of String, String())
    Private ReadOnly objLock As New Object

    Public Sub New(ByVal ADXModule As ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub

#Region "Connection"

    ''' <summary>
    ''' Verbindet mit den Elementen des Ordners (mit IncludeSubFolders auch der Unterordner) und
    ''' merkt sich die verknüpften Elemente.
    ''' </summary>
    Public Shadows Function ConnectTo(ByVal Folder As Object, ByVal IncludeSubFolders As Boolean) As Boolean
        Dim bolResult As Boolean = False
        Try
            bolResult = MyBase.ConnectTo(Folder, IncludeSubFolders)
            If bolResult Then
                SyncLock objLock
                    dctLinkedItems.Clear()
                End SyncLock
                ReadLinkedItems(Folder, IncludeSubFolders)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
        Return bolResult
    End Function

    Public Shadows Sub RemoveConnection()
        MyBase.RemoveConnection()
        SyncLock objLock
            dctLinkedItems.Clear()
        End SyncLock
    End Sub

#End Region

#Region "Events"

    Public Overrides Sub ProcessItemAdd(ByVal Item As Object)
        QueueItemEvent(Item, EventActionType.EntryAdded)
    End Sub

    Public Overrides Sub ProcessItemChange(ByVal Item As Object)
        QueueItemEvent(Item, EventActionType.EntryEdited)
    End Sub

    Public Overrides Sub ProcessItemRemove()
        If Not IsActive() Then Return

        Dim lstCached As List(Of KeyValuePair(Of String, String()))
        SyncLock objLock
            lstCached = dctLinkedItems.ToList
        End SyncLock
        If lstCached.Count = 0 Then Return

        Try
            ' Aktuelle EntryIDs je Ordner, in dem verknüpfte Elemente lagen
            Dim dctFolderItems As New Dictionary(Of String, HashSet(Of String))
            For Each kvp As KeyValuePair(Of String, String()) In lstCached
                Dim strFolderID As String = kvp.Value(0)
                If Not dctFolderItems.ContainsKey(strFolderID) Then
                    Dim hsIDs As New HashSet(Of String)
                    Dim objFolder As Object = Nothing
                    Try
                        objFolder = objConnector.objOL_NS.GetFolderFromID(strFolderID)
                    Catch
                    End Try
                    If objFolder IsNot Nothing Then
                        For Each objItem As Object In objFolder.Items
                            Try
                                hsIDs.Add(objItem.EntryID.ToString)
                            Catch
                            End Try
                        Next
                    End If
                    dctFolderItems.Add(strFolderID, hsIDs)
                End If
            Next

            For Each kvp As KeyValuePair(Of String, String()) In lstCached
                If Not dctFolderItems(kvp.Value(0)).Contains(kvp.Key) Then
                    SyncLock objLock
                        dctLinkedItems.Remove(kvp.Key)
                    End SyncLock
                    objLogger.Write("Linked item removed from folder (EntryID = " & kvp.Key & ", SID = " & kvp.Value(2) & ")", UNILOG_MSGLEVEL.Detail, "clsEvents_Items", "ProcessItemRemove", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    objEventBuffer.SetEvent("0" _
                                            & "|" & kvp.Value(1) _
                                            & "|" & CInt(EventActionType.EntryDeleted).ToString _
                                            & "|" & kvp.Value(0) _
                                            & "|" & kvp.Key _
                                            & "|" & kvp.Value(2))
                End If
            Next
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
    End Sub

#End Region

#Region "Helper"

    ''' <summary>
    ''' Der Connector ist aktiv und hat einen Ereignispuffer.
    ''' </summary>
    Friend Shared Function IsActive() As Boolean
        Return objConnector IsNot Nothing AndAlso objEventBuffer IsNot Nothing AndAlso
               objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive
    End Function

    Private Sub QueueItemEvent(ByVal Item As Object, ByVal Action As EventActionType)
        If Item Is Nothing OrElse Not IsActive() Then Return

        Try
            Dim strEntryID As String = IsNullOrNothing(Item.EntryID, "").ToString
            Dim strFolderID As String = IsNullOrNothing(Item.Parent.EntryID, "").ToString
            If strEntryID.Length = 0 OrElse strFolderID.Length = 0 Then Return

            ' Nur Ordner, die abgeglichen und nicht nur manuell abgelegt werden
            If Not IsWatchedFolder(strFolderID) Then Return

            Dim enumType As EventDataType = GetDataType(strFolderID, Item)
            Select Case enumType
                Case EventDataType.Mail
                    ' Mails werden nur abgelegt, nicht geändert oder gelöscht
                    If Action <> EventActionType.EntryAdded Then Return
                Case EventDataType.Contact, EventDataType.Appointment, EventDataType.Task
                    RememberItem(Item, strEntryID, strFolderID, enumType)
                Case Else
                    Return
            End Select

            objEventBuffer.SetEvent("0" _
                                    & "|" & CInt(enumType).ToString _
                                    & "|" & CInt(Action).ToString _
                                    & "|" & strFolderID _
                                    & "|" & strEntryID _
                                    & "|")
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
    End Sub

    Friend Shared Function IsWatchedFolder(ByVal FolderID As String) As Boolean
        With objConnector.Settings
            ' Mode 1 = nur manuell (siehe OL_WatchFolders)
            Return Val(.FolderEntry(FolderID, "IncludeFolder")) <> 0 AndAlso Val(.FolderEntry(FolderID, "Mode")) <> 1
        End With
    End Function

    ''' <summary>
    ''' Datentyp nach dem Ordnertyp der Einstellungen. In Kontakt-, Kalender- und Aufgabenordnern
    ''' zählt nur ein Element dieser Art (keine Verteilerlisten o. Ä.); ohne Ordnertyp entscheidet
    ''' die Outlook-Klasse des Elements.
    ''' </summary>
    Friend Shared Function GetDataType(ByVal FolderID As String, ByVal Item As Object) As EventDataType
        Dim enumItemType As EventDataType = EventDataType.Unspecified
        Try
            Select Case CInt(Item.Class)
                Case Outlook.OlObjectClass.olMail : enumItemType = EventDataType.Mail
                Case Outlook.OlObjectClass.olContact : enumItemType = EventDataType.Contact
                Case Outlook.OlObjectClass.olAppointment : enumItemType = EventDataType.Appointment
                Case Outlook.OlObjectClass.olTask : enumItemType = EventDataType.Task
            End Select
        Catch
        End Try

        Dim strFolderType As String = objConnector.Settings.FolderEntry(FolderID, "FolderType")
        Select Case strFolderType
            Case "Mail"
                Return EventDataType.Mail
            Case "Contact", "Appointment", "Task"
                If enumItemType.ToString <> strFolderType Then Return EventDataType.Unspecified
        End Select
        Return enumItemType
    End Function

    ''' <summary>
    ''' cRM-SID (Benutzereigenschaft "cRMSID") eines Elements, sonst ""
    ''' </summary>
    Friend Shared Function GetSID(ByVal Item As Object) As String
        Dim strSID As String = String.Empty
        Try
            Dim objProp As Object = Item.UserProperties.Find("cRMSID")
            If objProp IsNot Nothing Then strSID = IsNullOrNothing(objProp.Value, "").ToString.Trim
        Catch
        End Try
        Return strSID
    End Function

    Private Sub RememberItem(ByVal Item As Object, ByVal EntryID As String, ByVal FolderID As String, ByVal DataType As EventDataType)
        Dim strSID As String = GetSID(Item)
        SyncLock objLock
            If strSID.Length > 0 Then
                dctLinkedItems(EntryID) = New String() {FolderID, CInt(DataType).ToString, strSID}
            Else
                dctLinkedItems.Remove(EntryID)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Liest die verknüpften Elemente des Ordners (und der Unterordner) ein.
    ''' </summary>
    Private Sub ReadLinkedItems(ByVal Folder As Object, ByVal IncludeSubFolders As Boolean)
        Try
            Dim strFolderID As String = Folder.EntryID.ToString
            ' Mails werden nicht als gelöscht gemeldet, ihre Ordner brauchen keine Liste.
            If objConnector IsNot Nothing AndAlso objConnector.Settings.FolderEntry(strFolderID, "FolderType") <> "Mail" Then
                For Each objItem As Object In Folder.Items
                    Try
                        Dim enumItemType As EventDataType = GetDataType(strFolderID, objItem)
                        If enumItemType <> EventDataType.Unspecified AndAlso enumItemType <> EventDataType.Mail Then
                            RememberItem(objItem, objItem.EntryID.ToString, strFolderID, enumItemType)
                        End If
                    Catch
                    End Try
                Next
            End If
            If IncludeSubFolders Then
                For Each objSubFolder As Object In Folder.Folders
                    ReadLinkedItems(objSubFolder, True)
                Next
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
    End Sub

#End Region

End Class
