' Refreshes the mail-assignment panel whenever the Outlook folder or mail selection changes,
' always running on the form's UI thread. A Static flag blocks overlapping runs, and a Do loop
' repeats the refresh while bolSelChange has been set to True during a pass. Each pass checks the
' connector mode, the current folder and its clsFolderSettings, then builds a signature from the
' folder EntryID and the selected mails' EntryIDs; an unchanged signature skips the rebuild.
' Otherwise the contact, link and category lists and grid data sources are cleared and refilled
' per mail through GetMailInfo, AddContacts and AddLinks, driven by the mails' cRMSID user
' properties. The fields strLastFolderID and strLastSelectionIDs remember the last displayed
' state; clearing them forces the next call to rebuild.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl

Imports UNI_Logger

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

#Region "Declarations"

#End Region

#Region "Folder Connect Sub"

    ''' <summary>
    ''' Entry point for every selection or folder change; safe to call from any thread because it
    ''' re-dispatches itself onto the control's thread before touching UI or shared state.
    ''' </summary>
    Public Sub ConnectFolder()
        ' Invoke blocks the calling thread until the UI-thread call has finished, so callers see
        ' the refresh done when this returns.
        If Me.InvokeRequired Then
            Invoke(New MethodInvoker(Sub()
                                         Me.ConnectFolder()
                                     End Sub))
        Else
            ' Static inside an instance method keeps one flag per form instance across calls; it
            ' acts as a reentrancy guard so a nested call made while a refresh is running is
            ' logged and dropped instead of rebuilding the lists underneath the running pass.
            Static bolWorking As Boolean = False
            objLogger.Write("Current mail/folder selection change-event occured", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
            ' Only the first caller does the work; later change notifications are picked up by the
            ' loop below through bolSelChange rather than by a second run.
            If bolWorking = False Then
                bolWorking = True
                Try
                ' Closes the search drop-down first so it does not stay open over grid contents
                ' that are about to be replaced.
                Me.uddbSearch.CloseUp()
                objLogger.Write("Starting event handling loop...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                ' Each pass starts by clearing bolSelChange, so another pass runs only if
                ' something sets it to True while this pass is executing.
                Do
                    bolSelChange = False
                    objLogger.Write("Event handling loop (re-)entered", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                    ' The active tab key is saved before the lists are rebuilt so the same tab can
                    ' be reselected afterwards; it stays empty when no tab is active.
                    Dim strOldActiveTab As String = String.Empty
                    ' Folder settings are reset every pass; the visibility decision at the end
                    ' depends on them, so a pass that never loads settings hides the panel.
                    Me.objFolderSettings = Nothing
                    Me.Label1.Text = ""
                    If Me.UltraTabControl1.ActiveTab IsNot Nothing Then
                        strOldActiveTab = Me.UltraTabControl1.ActiveTab.Key
                    End If
                    ' Any mode other than InActive lets the refresh proceed; in InActive mode the
                    ' panel is emptied and disabled.
                    If objConnector.CurrentMode <> Outlook_cRMConnector.clsConnector.ConnectorMode.InActive Then
                        If (Me.FolderObj IsNot Nothing) Then
                            Try
                                ' A change of folder wipes the remembered selection, so even an
                                ' identical list of mail IDs in a new folder cannot match and is
                                ' redisplayed.
                                If strLastFolderID <> Me.FolderObj.EntryID Then
                                    strLastFolderID = Me.FolderObj.EntryID
                                    strLastSelectionIDs = ""
                                End If
                            Catch ex As Exception
                                ' If the EntryID cannot be read, both remembered values are
                                ' cleared so the next comparison always triggers a full rebuild.
                                strLastFolderID = ""
                                strLastSelectionIDs = ""
                            End Try

                            objLogger.Write("Current folder: " & Me.FolderObj.Name, 3, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                            ' Settings are looked up per folder by EntryID and read by string key
                            ' further down.
                            objFolderSettings = New clsFolderSettings(Me.FolderObj.EntryID)

                            ' Val turns a missing or non-numeric IncludeFolder into 0, so only a
                            ' numeric non-zero value together with FolderType "Mail" enables the
                            ' panel; e.g. "1" passes, "yes" and "" do not.
                            If objFolderSettings IsNot Nothing AndAlso Val(objFolderSettings("IncludeFolder")) <> 0 AndAlso objFolderSettings("FolderType") = "Mail" Then
                                Me.Visible = True
                                intSelCount = 0
                                ' UseCategories is read the same way; bolShowCategories later
                                ' decides whether categories are collected and displayed.
                                If Val(objFolderSettings("UseCategories")) <> 0 Then
                                    bolShowCategories = True
                                    Me.UltraTabControl1.Tabs("Categories").Visible = True
                                Else
                                    bolShowCategories = False
                                    Me.UltraTabControl1.Tabs("Categories").Visible = False
                                End If
                                ' The selection is taken from the active explorer each time it is
                                ' used; a Nothing selection is treated like an empty one and
                                ' logged as an error.
                                If objOLAddinModule.OutlookApp.ActiveExplorer().Selection IsNot Nothing Then
                                    intSelCount = objOLAddinModule.OutlookApp.ActiveExplorer().Selection.Count
                                Else
                                    intSelCount = 0
                                    objLogger.Write("Failed to access current mail selection", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                End If
                                ' An empty selection takes the branch at the end that clears
                                ' everything and disables the panel.
                                If intSelCount > 0 Then
                                    Me.Enabled = True
                                    Me.lstCategories.Clear()
                                    Me.lstMailSIDs.Clear()
                                    ' The selection signature starts with the folder EntryID and
                                    ' gets ",<EntryID>" appended per readable mail; folder F with
                                    ' mails A and B gives "F,A,B", so the order of the selection
                                    ' matters for the comparison.
                                    strSelectionIDs = Me.FolderObj.EntryID
                                    bolMultiSelection = (intSelCount > 1)
                                    ' Builds the status label from a singular or plural culture
                                    ' string and a folder phrase whose @folder placeholder is
                                    ' replaced by the folder name; e.g. 3 selected mails give "3 "
                                    ' plus the plural string.
                                    Me.Label1.Text = intSelCount.ToString() & " " & IIf(intSelCount > 1, GetCultureString("000050"), GetCultureString("000049")) & " " & GetCultureString("000051").Replace("@folder", Me.FolderObj.Name)
                                    Dim objSelectionItem As Outlook.MailItem
                                    ' Outlook collections are 1-based, so positions run from 1 to
                                    ' Count inclusive.
                                    For intSelItemPos = 1 To intSelCount
                                        objSelectionItem = Nothing
                                        Try
                                            ' If reading the item or assigning it to a MailItem
                                            ' throws, the variable stays Nothing and that item
                                            ' contributes nothing to the signature.
                                            objSelectionItem = objOLAddinModule.OutlookApp.ActiveExplorer().Selection.Item(intSelItemPos)
                                        Catch
                                            DisposeObject(objSelectionItem)
                                        End Try
                                        If objSelectionItem IsNot Nothing Then
                                            strSelectionIDs &= "," & objSelectionItem.EntryID
                                        End If
                                        DisposeObject(objSelectionItem)
                                    Next
                                    objLogger.Write("Last selection: " & strLastSelectionIDs, 3, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                    objLogger.Write("Current selection: " & strSelectionIDs, 3, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                    ' An unchanged signature means the lists already show this
                                    ' selection, so only the controls are re-enabled and the
                                    ' expensive rebuild is skipped.
                                    If strSelectionIDs = strLastSelectionIDs Then
                                        If Me.Enabled Then
                                            objLogger.Write("Skipped display update because selection seems to be the same as before", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                            Me.btnAssign.Enabled = True
                                            Me.UltraTabControl1.Enabled = True
                                        Else
                                            ' A matching signature on a disabled panel does not
                                            ' count as displayed; forgetting it forces the next
                                            ' call to rebuild.
                                            objLogger.Write("Clearing last selection due to disabled panel (2)", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                            strLastFolderID = ""
                                            strLastSelectionIDs = ""
                                        End If
                                    Else
                                        objLogger.Write("Updating display with currently selected mail(s)...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                        ' All cached lists and the four grid data sources are
                                        ' emptied before refilling, otherwise rows of the previous
                                        ' selection would remain mixed with the new ones.
                                        lstMailConcerns.Clear()
                                        lstMailLinks.Clear()
                                        lstContacts.Clear()
                                        lstLinks.Clear()
                                        Me.ContactDataSource.Rows.Clear()
                                        Me.cRMContactsDataSource.Rows.Clear()
                                        Me.LinkDataSource.Rows.Clear()
                                        Me.cRMLinksDataSource.Rows.Clear()
                                        ' Second pass over the same selection, this time reading
                                        ' each mail's properties and filling the grids.
                                        For intSelItemPos = 1 To intSelCount
                                            Dim objMailItem As Outlook.MailItem = Nothing
                                            Try
                                                objMailItem = objOLAddinModule.OutlookApp.ActiveExplorer().Selection.Item(intSelItemPos)
                                            Catch
                                                DisposeObject(objMailItem)
                                            End Try
                                            If objMailItem IsNot Nothing Then
                                                Dim bolHasCRMConcern As Boolean = False
                                                ' User properties are walked from the last index
                                                ' down to 1; each property read is wrapped so one
                                                ' unreadable property is skipped without aborting
                                                ' the mail.
                                                For intUserProps As Integer = objMailItem.UserProperties.Count To 1 Step -1
                                                    Try
                                                        Dim objUserProp As Outlook.UserProperty = objMailItem.UserProperties.Item(intUserProps)
                                                        ' Any property whose name starts with "cRMSID" marks
                                                        ' the mail as linked to the connector, so several
                                                        ' such properties per mail are all collected.
                                                        If objUserProp.Name.StartsWith("cRMSID") Then
                                                            bolHasCRMConcern = True
                                                            ' Values are stored wrapped in single quotes, e.g.
                                                            ' 42 becomes '42'.
                                                            lstMailSIDs.Add("'" & objUserProp.Value.ToString & "'")
                                                            objLogger.Write("Mail-SID added:  " & objUserProp.Value.ToString, 3, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                                        End If
                                                        DisposeObject(objUserProp)
                                                    Catch
                                                    End Try
                                                Next
                                                ' lstMailSIDs is cleared only once before the loop,
                                                ' so it accumulates over all selected mails; after
                                                ' mail 1 with '17' and mail 2 with '42', strMailSIDs
                                                ' is "'17','42'" and strFirstMailSID stays "'17'".
                                                If lstMailSIDs.Count > 0 Then
                                                    strFirstMailSID = lstMailSIDs(0)
                                                    strMailSIDs = String.Join(",", lstMailSIDs.ToArray)
                                                Else
                                                    strFirstMailSID = ""
                                                    strMailSIDs = ""
                                                End If
                                                ' Mails without any cRMSID property are skipped
                                                ' entirely: no categories, no database lookup and no
                                                ' grid rows.
                                                If bolHasCRMConcern = True Then
                                                    If bolShowCategories Then
                                                        objLogger.Write("Adding categories of mail '" & objMailItem.Subject & "' to list...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                                        ' A mail with no categories is passed as an empty
                                                        ' string rather than Nothing.
                                                        AddCategories(IsNullOrNothing(objMailItem.Categories, ""))
                                                    End If
                                                    Try
                                                        objLogger.Write("Searching for Db infos of mail '" & objMailItem.Subject & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                                        ' GetMailInfo takes no arguments and is called right
                                                        ' after strFirstMailSID and strMailSIDs are updated
                                                        ' for this mail, followed by AddContacts and
                                                        ' AddLinks for the same mail.
                                                        GetMailInfo()
                                                        objLogger.Write("Displaying concerns of mail '" & objMailItem.Subject & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                                        Me.AddContacts(objMailItem)
                                                        objLogger.Write("Displaying links of mail '" & objMailItem.Subject & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                                        Me.AddLinks(objMailItem)
                                                    Catch ex As Exception
                                                        ' A failure while loading or displaying data
                                                        ' disables the panel; the later Enabled check then
                                                        ' clears the remembered selection instead of storing
                                                        ' a half-built state as current.
                                                        Me.Enabled = False
                                                        objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString())
                                                    End Try
                                                Else
                                                    objLogger.Write("Skipped display update because no cRMSID-Properties found in current mail " & objMailItem.Subject, 3, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                                End If
                                                ' Each mail COM object is released before moving to
                                                ' the next position.
                                                DisposeObject(objMailItem)
                                            End If
                                        Next
                                        ' Enabled is False here only if a mail's lookup failed
                                        ' above, since it was set True before the loops.
                                        If Me.Enabled Then
                                            ' The show-mails button works only for exactly one
                                            ' selected mail that carries at least one cRMSID.
                                            Me.btnShowMails.Enabled = IIf(bolMultiSelection, False, (lstMailSIDs.Count > 0))
                                            If bolShowCategories Then DisplayCategories()
                                            ' The contacts grid is sorted by the Check column and
                                            ' then by Name ascending.
                                            With Me.grdContacts.DisplayLayout.Bands(0).SortedColumns
                                                ' The second argument is the descending flag:
                                                ' descending for a single mail, ascending for a
                                                ' multi-selection.
                                                .Add("Check", IIf(bolMultiSelection, False, True))
                                                .Add("Name", False)
                                            End With
                                            Me.btnAssign.Enabled = True
                                            Me.UltraTabControl1.Enabled = True
                                            ' Reselects the tab that was active before the
                                            ' rebuild, looked up by its saved key, so the user's
                                            ' tab survives a selection change.
                                            If strOldActiveTab.Length > 0 Then
                                                Me.UltraTabControl1.Tabs(strOldActiveTab).Active = True
                                                Me.UltraTabControl1.SelectedTab = Me.UltraTabControl1.Tabs(strOldActiveTab)
                                            End If
                                            objLogger.Write("Setting last selection to current selection", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                            ' Storing the signature only after a successful
                                            ' rebuild is what lets the next identical selection
                                            ' take the skip path above.
                                            strLastSelectionIDs = strSelectionIDs
                                        Else
                                            objLogger.Write("Clearing last selection due to disabled panel (1)", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                            ' The failed rebuild is forgotten so a retry on the
                                            ' same selection rebuilds instead of being skipped.
                                            strLastFolderID = ""
                                            strLastSelectionIDs = ""
                                        End If
                                    End If
                                Else
                                    ' An empty or unreadable selection clears the grids and cached
                                    ' lists, forgets the remembered state and disables the panel.
                                    objLogger.Write("Skipped display update because current selection is empty", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                    lstMailConcerns.Clear()
                                    lstMailLinks.Clear()
                                    lstContacts.Clear()
                                    lstLinks.Clear()
                                    Me.ContactDataSource.Rows.Clear()
                                    Me.cRMContactsDataSource.Rows.Clear()
                                    Me.LinkDataSource.Rows.Clear()
                                    Me.cRMLinksDataSource.Rows.Clear()
                                    strLastFolderID = ""
                                    strLastSelectionIDs = ""
                                    Me.Enabled = False
                                End If
                            Else
                                ' A folder that is not included or not of type Mail is handled
                                ' like an empty selection; its settings stay loaded, which drives
                                ' the visibility check below.
                                objLogger.Write("Clearing last selection due to unconfigured folder", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                                lstMailConcerns.Clear()
                                lstMailLinks.Clear()
                                lstContacts.Clear()
                                lstLinks.Clear()
                                Me.ContactDataSource.Rows.Clear()
                                Me.cRMContactsDataSource.Rows.Clear()
                                Me.LinkDataSource.Rows.Clear()
                                Me.cRMLinksDataSource.Rows.Clear()
                                strLastFolderID = ""
                                strLastSelectionIDs = ""
                                Me.Enabled = False
                            End If
                        Else
                            ' Without a current folder no settings are loaded, so the panel is
                            ' also hidden after this pass.
                            objLogger.Write("Clearing last selection due to missing folder", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                            lstMailConcerns.Clear()
                            lstMailLinks.Clear()
                            lstContacts.Clear()
                            lstLinks.Clear()
                            Me.ContactDataSource.Rows.Clear()
                            Me.cRMContactsDataSource.Rows.Clear()
                            Me.LinkDataSource.Rows.Clear()
                            Me.cRMLinksDataSource.Rows.Clear()
                            strLastFolderID = ""
                            strLastSelectionIDs = ""
                            Me.Enabled = False
                        End If
                    Else
                        ' With the connector inactive the panel is emptied, disabled and, since no
                        ' settings are loaded, hidden.
                        objLogger.Write("Clearing last selection due to inactive connector", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                        lstMailConcerns.Clear()
                        lstMailLinks.Clear()
                        lstContacts.Clear()
                        lstLinks.Clear()
                        Me.ContactDataSource.Rows.Clear()
                        Me.cRMContactsDataSource.Rows.Clear()
                        Me.LinkDataSource.Rows.Clear()
                        Me.cRMLinksDataSource.Rows.Clear()
                        strLastFolderID = ""
                        strLastSelectionIDs = ""
                        Me.Enabled = False
                    End If
                    objLogger.Write("New 'last selection': " & strLastSelectionIDs, 3, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
                    ' Visibility depends only on FolderType: a Mail folder keeps the panel shown
                    ' even if IncludeFolder is off (it is then just disabled), while any other
                    ' type or missing settings hides it.
                    If objFolderSettings IsNot Nothing Then
                        If objFolderSettings("FolderType") = "Mail" Then
                            If Me.Visible = False Then
                                Me.Visible = True
                            End If
                        Else
                            Me.Visible = False
                        End If
                    Else
                        Me.Visible = False
                    End If
                Loop Until bolSelChange = False
                Finally
                    ' The guard is released in Finally so an exception escaping a pass still lets
                    ' later calls run; the exception itself is not caught here and propagates to
                    ' the caller.
                    bolWorking = False
                End Try
            Else
                ' Reached for a call made while another refresh is still in progress on this form.
                objLogger.Write("Skipped display update because already working", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        End If
    End Sub

#End Region

End Class
