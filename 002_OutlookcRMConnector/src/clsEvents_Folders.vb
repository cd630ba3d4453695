Option Strict Off
Option Explicit On

Imports AddinExpress.MSO
Imports UNI_Logger.Log
Imports System.Reflection

''' <summary>
''' Receives Outlook folder events through the Add-in Express base class. Added and changed folders
''' are ignored; only folder removal is passed on to the connector's event buffer.
''' </summary>
Public Class clsEvents_Folders

    Inherits ADXOutlookFoldersEvents

    Public Sub New(ByVal ADXModule As ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub

    Public Overrides Sub ProcessFolderAdd(ByVal Folder As Object)

    End Sub

    Public Overrides Sub ProcessFolderChange(ByVal Folder As Object)

    End Sub

    ''' <summary>
    ''' The removal event carries no folder, so the buffered record names only the kind "Folder" and
    ''' leaves its last two fields empty. Nothing is queued when objConnector is Nothing or its mode
    ''' is InActive.
    ''' </summary>
    Public Overrides Sub ProcessFolderRemove()

        ' Prüfen, ob der Connector aktiv ist
        If Not objConnector Is Nothing Then
            If objConnector.CurrentMode <> clsConnector.ConnectorMode.InActive Then
                objLogger.Write("Start...", UNILOG_MSGLEVEL.UNILOG_DEBUG2, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())

                Try
                    If Not objEventBuffer Is Nothing Then
                        ' Builds a pipe-delimited record: "0", the numeric value of
                        ' EventDataType.Unspecified, the numeric value of
                        ' EventActionType.EntryDeleted, the literal "Folder", then two empty
                        ' fields.
                        objEventBuffer.SetEvent("0" _
                                                & "|" & Val(EventDataType.Unspecified).ToString _
                                                & "|" & Val(EventActionType.EntryDeleted).ToString _
                                                & "|Folder" _
                                                & "||")
                    End If
                Catch ex As Exception
                    ' Errors from buffering are logged and not rethrown, so the Outlook event
                    ' handler always returns normally.
                    objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End If
        End If

    End Sub

End Class
