Option Strict Off
Option Explicit On

Imports AddinExpress.MSO
Imports UNI_Logger.Log

''' <summary>
''' Ereignisse des gerade ausgewählten oder geöffneten Termins, der Aufgabe oder des Kontakts
''' (AddinModule: ExplorerActivate/InspectorActivate). Das Speichern wird als Änderung, das Löschen
''' als Löschung in den Ereignispuffer gestellt ("0|Datentyp|Aktion|Ordner-ID|EntryID|SID"); beim
''' Löschen ist die cRM-SID hier noch lesbar. Wie bei clsEvents_Items nur für Ordner, die abgeglichen
''' und nicht nur manuell abgelegt werden; doppelte Ereignisse fasst der Ereignispuffer zusammen.
''' </summary>
Public Class clsEvents_Item

    Inherits ADXOutlookItemEvents

    ' Zuletzt verbundenes Element (ProcessWrite liefert es nicht mit)
    Private objItem As Object = Nothing

    Public Sub New(ByVal ADXModule As ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub

    ''' <summary>
    ''' Verbindet mit den Ereignissen des Elements; mit DisconnectPrevious wird das bisherige Element
    ''' zuvor getrennt.
    ''' </summary>
    Public Shadows Function ConnectTo(ByVal Item As Object, ByVal DisconnectPrevious As Boolean) As Boolean
        Dim bolResult As Boolean = MyBase.ConnectTo(Item, DisconnectPrevious)
        If bolResult Then objItem = Item
        Return bolResult
    End Function

    Public Shadows Sub RemoveConnection()
        MyBase.RemoveConnection()
        objItem = Nothing
    End Sub

    Public Overrides Sub ProcessWrite(ByVal e As ADXCancelEventArgs)
        QueueItemEvent(objItem, EventActionType.EntryEdited)
    End Sub

    Public Overrides Sub ProcessBeforeDelete(ByVal Item As Object, ByVal e As ADXCancelEventArgs)
        QueueItemEvent(IIf(Item Is Nothing, objItem, Item), EventActionType.EntryDeleted)
    End Sub

    Private Sub QueueItemEvent(ByVal Item As Object, ByVal Action As EventActionType)
        If Item Is Nothing OrElse Not clsEvents_Items.IsActive() Then Return

        Try
            Dim strEntryID As String = IsNullOrNothing(Item.EntryID, "").ToString
            Dim strFolderID As String = IsNullOrNothing(Item.Parent.EntryID, "").ToString
            ' Ein neues, noch nie gespeichertes Element meldet ItemAdd (clsEvents_Items).
            If strEntryID.Length = 0 OrElse strFolderID.Length = 0 Then Return
            If Not clsEvents_Items.IsWatchedFolder(strFolderID) Then Return

            Dim enumType As EventDataType = clsEvents_Items.GetDataType(strFolderID, Item)
            Select Case enumType
                Case EventDataType.Contact, EventDataType.Appointment, EventDataType.Task
                Case Else
                    Return
            End Select

            Dim strSID As String = String.Empty
            If Action = EventActionType.EntryDeleted Then
                ' Ohne Verknüpfung gibt es im cRM nichts zu löschen.
                strSID = clsEvents_Items.GetSID(Item)
                If strSID.Length = 0 Then Return
            End If

            objLogger.Write("Item event (" & Action.ToString & ") for EntryID = " & strEntryID, UNILOG_MSGLEVEL.Detail, "clsEvents_Item", "QueueItemEvent", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            objEventBuffer.SetEvent("0" _
                                    & "|" & CInt(enumType).ToString _
                                    & "|" & CInt(Action).ToString _
                                    & "|" & strFolderID _
                                    & "|" & strEntryID _
                                    & "|" & strSID)
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
    End Sub

End Class
