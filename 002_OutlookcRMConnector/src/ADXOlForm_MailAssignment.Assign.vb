' Assigns each selected Outlook mail to communication entries in the SQL database and applies the
' pane's checked contacts, categories and links to those entries. For every selected mail, the
' handler works in a fixed order: it loads stored file paths, assigns or removes contacts, adds
' the cRM contacts, creates a fallback entry if none exists, writes categories and links, and then
' saves the mail. It shares state with the rest of the partial class. The fields lstMailSIDs,
' strMailSIDs and strFirstMailSID hold the quoted SIDs of the current communication entries and
' are rebuilt together after every add or remove. When a removal or link command fails,
' bolHasErrors skips the later steps for that mail, and a failure after the path query also stops
' the loop over the selection. When the selection loop ran, the remembered folder and selection
' are cleared so the pane sees its state as changed.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports System.Reflection
Imports System.ComponentModel.ComponentResourceManager
Imports Microsoft.Office.Core
Imports Infragistics.Shared

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Runs the whole assignment for the current Outlook selection. The grids behind
    ''' ContactDataSource, cRMContactsDataSource, CategoryDataSource, LinkDataSource and
    ''' cRMLinksDataSource supply the choices, and objConnector supplies the database and the table
    ''' and column names used in every statement.
    ''' </summary>
    Private Sub btnAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAssign.Click
        ' The handler touches grid data and shows message boxes, so a call from another thread is
        ' re-run through Invoke on the form's own thread instead of continuing here.
        If InvokeRequired Then
            Me.Invoke(Sub() btnAssign_Click(sender, e))
        Else
            ' intSelCount is the number of selected items and doubles as the upper bound of the
            ' selection loop. With zero selected, the handler only shows the 000069 message and
            ' changes nothing.
            If intSelCount > 0 Then
                ' bolReload stays False unless the selection loop actually runs. bolForceReload
                ' starts True and means "forced categories are required but none is checked",
                ' which blocks the assignment.
                Dim bolReload As Boolean = False
                Dim bolForceReload As Boolean = True
                ' Val turns the folder setting into a number, so a missing or non-numeric value
                ' counts as zero (not forced). The block can only apply when the category grid is
                ' shown.
                If bolShowCategories AndAlso (Val(objFolderSettings("ForceCategories")) <> 0) Then
                    ' if categories are shown and set as "forced", check if any item has been checked
                    For i As Integer = 0 To CategoryDataSource.Rows.Count - 1
                        ' Any row whose Check value is not False after IsNullOrNothing, with True
                        ' as the fallback, clears the block. So one checked row is enough, and the
                        ' first such row ends the scan.
                        If IsNullOrNothing(CategoryDataSource.Rows(i).GetCellValue("Check"), True) <> False Then
                            bolForceReload = False
                            Exit For
                        End If
                    Next
                Else
                    ' With categories hidden or not forced, there is nothing to enforce, so the
                    ' assignment always proceeds.
                    bolForceReload = False
                End If
                If bolForceReload Then
                    ' The 000065 text has its "@target" placeholder replaced by the singular
                    ' (000063) or plural (000064) text depending on whether exactly one item is
                    ' selected. Nothing is written in this case.
                    MyMsgBox(
                        GetCultureString("000065").Replace(
                        "@target", IIf(intSelCount = 1, GetCultureString("000063"), GetCultureString("000064"))
                        ),
                        MsgBoxStyle.Exclamation,
                        GetCultureString("000066")
                    )
                Else
                    ' Without a folder object or an Explorer selection, the loop is skipped and
                    ' bolReload stays False, so the remembered selection is also left untouched.
                    If FolderObj IsNot Nothing Then
                        If objOLAddinModule.OutlookApp.ActiveExplorer.Selection IsNot Nothing Then
                            ' Outlook selection indexes start at 1, so the loop runs from 1 to
                            ' intSelCount. The count is fixed before the loop, so the selection is
                            ' expected to keep at least that many items while mails are processed.
                            For index As Integer = 1 To intSelCount
                                Dim objMail As clsMailItem = Nothing
                                ' If fetching the item or wrapping it in clsMailItem throws,
                                ' objMail stays Nothing and that item is skipped silently. The
                                ' loop then continues with the next index.
                                Try
                                    Dim obj = objOLAddinModule.OutlookApp.ActiveExplorer.Selection.Item(index)
                                    objMail = New clsMailItem(obj)
                                Catch
                                    If objMail IsNot Nothing Then
                                        objMail.Dispose()
                                    End If
                                End Try
                                If objMail IsNot Nothing Then
                                    Dim bolHasErrors As Boolean = False
                                    ' colMailDumppaths maps a communication SID to the file path
                                    ' stored on its entry. It is filled once per mail and used
                                    ' only when a contact removal deletes an entry, so the
                                    ' matching file can be deleted too.
                                    Dim colMailDumppaths As New Collection
                                    Dim strMailSql As String = String.Empty
                                    ' The path lookup only runs when the form already knows
                                    ' communication SIDs. strMailSIDs is a comma-joined list of
                                    ' quoted SIDs, so it drops straight into the IN clause.
                                    If strMailSIDs.Length > 0 Then
                                        strMailSql = String.Empty
                                        With objConnector.Settings
                                            strMailSql = "SELECT [" & .KOMM_SID & "]" & vbNewLine &
                                                         "     , [" & .KOMM_Pfad & "]" & vbNewLine &
                                                         "  FROM [dbo].[" & .Table_KOMMUNIKATION & "]" & vbNewLine &
                                                         " WHERE ([" & .KOMM_SID & "] IN (" & strMailSIDs & "))"
                                        End With
                                        ' The reader is closed in the Finally block whether the
                                        ' query succeeds or throws, so the connection is released
                                        ' before any further commands run.
                                        Dim objReader As New clsSQL_Reader(objConnector.objDb, 0)
                                        Try
                                            objReader.Get_QueryResult(strMailSql, CommandBehavior.SingleResult)
                                            With objReader
                                                If .ResultSet IsNot Nothing Then
                                                    If .ResultSet.HasRows Then
                                                        Do While .ResultSet.Read()
                                                            ' ToString on a database null gives an empty string,
                                                            ' so rows with a missing SID or path are dropped by
                                                            ' the length check below rather than stored as empty
                                                            ' keys.
                                                            Dim strSqlName As String = IsNullOrNothing(.ResultSet.Item(0).ToString, "").ToString.Trim
                                                            Dim strSqlValue As String = IsNullOrNothing(.ResultSet.Item(1).ToString, "").ToString.Trim
                                                            If (strSqlName.Length > 0) AndAlso (strSqlValue.Length > 0) Then
                                                                ' The SID is used as the Collection key. A repeated
                                                                ' SID would make Add throw, and the general Catch
                                                                ' turns that into bolHasErrors for the whole mail.
                                                                colMailDumppaths.Add(strSqlValue, strSqlName)
                                                            End If
                                                        Loop
                                                    End If
                                                End If
                                            End With
                                        Catch ex As SqlClient.SqlException
                                            ' Any failure while reading paths is logged and marks
                                            ' this mail as failed. The mail then gets the 000068
                                            ' message, and the loop moves on to the next selected
                                            ' item.
                                            bolHasErrors = True
                                            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                        Catch ex As Exception
                                            bolHasErrors = True
                                            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                        Finally
                                            If objReader IsNot Nothing Then
                                                objReader.Close()
                                                objReader = Nothing
                                            End If
                                        End Try
                                    End If
                                    ' Everything below runs only if the path lookup succeeded or
                                    ' was not needed. Once set, bolHasErrors gates each later
                                    ' stage for this mail.
                                    If bolHasErrors = False Then
                                        Dim strSids As String = String.Empty
                                        ' Collects the values of every user property whose name
                                        ' starts with "cRMSID" into a quoted, comma-separated list
                                        ' that is handed to each CreateSingleDump call. The loop
                                        ' runs backwards and swallows per-property errors, so one
                                        ' unreadable property does not stop the scan.
                                        For intIndex As Integer = objMail.UserProperties.Count To 1 Step -1
                                            Try
                                                Dim objUserProperty As Outlook.UserProperty = objMail.UserProperties.Item(intIndex)
                                                If objUserProperty.Name.StartsWith("cRMSID") Then
                                                    ' Single quotes in a value are doubled so the value
                                                    ' stays inside its SQL string literal. For example,
                                                    ' properties holding A and B read in reverse order
                                                    ' give ",'B','A'", which the leading-comma trim
                                                    ' below turns into "'B','A'".
                                                    strSids &= ",'" & objUserProperty.Value.ToString.Replace("'", "''") & "'"
                                                End If
                                                DisposeObject(objUserProperty)
                                            Catch
                                            End Try
                                        Next
                                        If strSids.StartsWith(",") Then
                                            strSids = strSids.Substring(1)
                                        End If

                                        ' Each contact row has a three-way Check value. True
                                        ' assigns the contact, False removes an existing
                                        ' assignment, and a database null leaves the row
                                        ' untouched.
                                        If ContactDataSource.Rows.Count > 0 Then
                                            For i As Integer = 0 To ContactDataSource.Rows.Count - 1
                                                With ContactDataSource.Rows(i)
                                                    If .GetCellValue("Check") IsNot DBNull.Value Then
                                                        If .GetCellValue("Check") = True Then
                                                            'Assign contacts
                                                            Dim strSID As String = New clsDumpMail() _
                                                             .CreateSingleDump(
                                                                objMail,
                                                                .GetCellValue("Table").ToString,
                                                                .GetCellValue("SID").ToString,
                                                                strSids,
                                                                objFolderSettings.Folder_ID
                                                            )
                                                            ' An empty return means no entry was created, so
                                                            ' nothing is recorded. A new SID is stored quoted in
                                                            ' lstMailSIDs, and only when it is not already
                                                            ' there, which keeps the list free of duplicates.
                                                            If strSID.Length > 0 Then
                                                                If lstMailSIDs.Contains("'" & strSID & "'") = False Then
                                                                    lstMailSIDs.Add("'" & strSID & "'")
                                                                    objLogger.Write("Mail-SID added:  " & strSID, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                                                    ' The three SID fields are always rebuilt together.
                                                                    ' For example, lstMailSIDs of 'A' and 'B' gives
                                                                    ' strMailSIDs "'A','B'" and strFirstMailSID "'A'",
                                                                    ' and an empty list gives two empty strings.
                                                                    strMailSIDs = String.Join(",", lstMailSIDs.ToArray)
                                                                    If lstMailSIDs.Count > 0 Then
                                                                        strFirstMailSID = lstMailSIDs(0)
                                                                    Else
                                                                        strFirstMailSID = ""
                                                                    End If
                                                                End If
                                                            End If
                                                        ElseIf strMailSIDs.Length > 0 Then
                                                            'Remove assigned contacts if requested and no other assignments have the same contact assigned
                                                            Dim strSQL As String = String.Empty
                                                            ' Removing needs at least one known communication
                                                            ' SID. The contact SID is converted to the GUID
                                                            ' literal form so it can be compared directly in the
                                                            ' query below.
                                                            Dim strCommSID As String = .GetCellValue("SID").ToString
                                                            Dim strNewCommSID As String = String.Empty
                                                            With objConnector
                                                                strCommSID = .objDb.GetSQLGUID(strCommSID)
                                                                ' The employee-relation value and the column's data
                                                                ' type decide the match. An entry counts if its
                                                                ' relation equals the current value or is empty. For
                                                                ' a uniqueidentifier column, "empty" means NULL
                                                                ' only; for other types, NULL and blank text after
                                                                ' LTRIM both count.
                                                                Dim strEmpRelValue As String = GetEmpRelValue(.Settings.Table_KOMMUNIKATION, .Settings.KOMM_REL_Emp, "", "", False)
                                                                Dim bolIsEmpRelGUID As Boolean = (.objDb.FieldType(.Settings.Table_KOMMUNIKATION, .Settings.KOMM_REL_Emp).ToLower = "uniqueidentifier")
                                                                'Get the first communication entry with remaining assignment for this contact
                                                                strSQL = "SELECT TOP 1 [" & .Settings.KOMM_SID & "]" & vbNewLine &
                                                                         "  FROM [dbo].[" & .Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                         " WHERE ([" & .Settings.KOMM_SID & "] IN (" & strMailSIDs & "))" & vbNewLine &
                                                                         "   AND (([" & .Settings.KOMM_REL_Emp & "] = " & strEmpRelValue & ") OR (" &
                                                                                   IIf(bolIsEmpRelGUID,
                                                                                       "[" & .Settings.KOMM_REL_Emp & "] IS NULL",
                                                                                       "LTRIM(IsNULL([" & .Settings.KOMM_REL_Emp & "], '')) = ''") &
                                                                               "))"
                                                                ' Persons are matched on the person column.
                                                                ' Companies are matched on the company column, but
                                                                ' only entries without a person, so a person entry
                                                                ' at that company is not removed when the company is
                                                                ' unchecked. Rows from any other table add no
                                                                ' contact filter.
                                                                Dim strContactTable As String = ContactDataSource.Rows(i).GetCellValue("Table").ToString
                                                                If strContactTable = .Settings.Table_PERSONEN Then
                                                                    strSQL &= vbNewLine &
                                                                             "   AND ([" & .Settings.KOMM_SID_Pers & "] = " & strCommSID & ")"
                                                                ElseIf strContactTable = .Settings.Table_FIRMEN Then
                                                                    strSQL &= vbNewLine &
                                                                             "   AND ([" & .Settings.KOMM_SID_Pers & "] IS NULL)" & vbNewLine &
                                                                             "   AND ([" & .Settings.KOMM_SID_Firma & "] = " & strCommSID & ")"
                                                                End If
                                                                ' Sorting the employee-relation column in descending
                                                                ' order puts entries that carry a user value ahead
                                                                ' of NULL or blank ones, so TOP 1 prefers the user's
                                                                ' own entry when both exist.
                                                                strSQL &= vbNewLine &
                                                                    "ORDER BY [" & .Settings.KOMM_REL_Emp & "] DESC" 'Entries with user entry first
                                                                ' An empty result means this contact has no matching
                                                                ' entry among the mail's SIDs. In that case nothing
                                                                ' is deleted and the mail's properties are still
                                                                ' cleaned up below.
                                                                strNewCommSID = .objDb.GetSingleValue(strSQL, "").ToString
                                                                If strNewCommSID.Length > 0 Then
                                                                    If bolShowCategories Then
                                                                        strSQL = "DELETE" & vbNewLine &
                                                                                 "  FROM [dbo].[" & .Settings.Table_CategoryAss & "]" & vbNewLine &
                                                                                 " WHERE ([" & .Settings.CategoryAssRECID_Comm & "] = " & .objDb.GetSQLGUID(strNewCommSID) & ")"
                                                                    End If
                                                                    ' The two variables are passed to Execute_Command
                                                                    ' and are reset before each reuse. The category
                                                                    ' assignments are deleted first and the entry itself
                                                                    ' second. If either command fails, bolHasErrors
                                                                    ' stops the rest of this mail.
                                                                    Dim oThisIsARemnantOfTheLastCentury As Object = Nothing
                                                                    Dim oAlsoThis As Integer = 0
                                                                    If objConnector.objDb.Execute_Command(strSQL, oThisIsARemnantOfTheLastCentury, oAlsoThis) Then
                                                                        strSQL = "DELETE" & vbNewLine &
                                                                                 "  FROM [dbo].[" & .Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                                 " WHERE ([" & .Settings.KOMM_SID & "] = " & .objDb.GetSQLGUID(strNewCommSID) & ")"
                                                                        oThisIsARemnantOfTheLastCentury = Nothing
                                                                        oAlsoThis = 0
                                                                        If objConnector.objDb.Execute_Command(strSQL, oThisIsARemnantOfTheLastCentury, oAlsoThis) Then
                                                                            ' Once the entry is gone, the file recorded for it
                                                                            ' is deleted if it still exists. A failed file
                                                                            ' delete is ignored and leaves the key in
                                                                            ' colMailDumppaths. Only a successful delete removes
                                                                            ' the key.
                                                                            If colMailDumppaths.Contains(strNewCommSID) Then
                                                                                Dim strDumppath As String = colMailDumppaths.Item(strNewCommSID).ToString
                                                                                If strDumppath.Length > 0 Then
                                                                                    With My.Computer.FileSystem
                                                                                        If .FileExists(strDumppath) Then
                                                                                            Try
                                                                                                .DeleteFile(strDumppath)
                                                                                                colMailDumppaths.Remove(strNewCommSID)
                                                                                            Catch
                                                                                            End Try
                                                                                        End If

                                                                                    End With
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            bolHasErrors = True
                                                                        End If
                                                                    Else
                                                                        bolHasErrors = True
                                                                    End If
                                                                End If
                                                            End With
                                                            ' The removed SID is taken off the mail as well.
                                                            ' Only a cRMSID property whose value equals that SID
                                                            ' is deleted, and the form's SID lists are rebuilt
                                                            ' the same way as when a SID is added.
                                                            If bolHasErrors = False Then
                                                                'Remove cRM-SID
                                                                For intIndex As Integer = objMail.UserProperties.Count To 1 Step -1
                                                                    Try
                                                                        Dim objUserProperty As Outlook.UserProperty = objMail.UserProperties.Item(intIndex)
                                                                        If objUserProperty.Name.StartsWith("cRMSID") AndAlso (objUserProperty.Value = strNewCommSID) Then
                                                                            objUserProperty.Delete()
                                                                            lstMailSIDs.Remove("'" & strNewCommSID & "'")
                                                                            objLogger.Write("Mail-SID removed:  " & strNewCommSID, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                                                            strMailSIDs = String.Join(",", lstMailSIDs.ToArray)
                                                                            If lstMailSIDs.Count > 0 Then
                                                                                strFirstMailSID = lstMailSIDs(0)
                                                                            Else
                                                                                strFirstMailSID = ""
                                                                            End If
                                                                        End If
                                                                        DisposeObject(objUserProperty)
                                                                    Catch
                                                                    End Try
                                                                Next

                                                                'Remove leftover cRM-UserProperty if necessary
                                                                Dim bolHasSID As Boolean = False
                                                                ' Checks whether any cRMSID property is still on the
                                                                ' mail. If none remains, the separate "cRM" property
                                                                ' is removed too, so a mail with no assignments
                                                                ' carries neither property.
                                                                For intIndex As Integer = objMail.UserProperties.Count To 1 Step -1
                                                                    Try
                                                                        Dim objUserProperty As Outlook.UserProperty = objMail.UserProperties.Item(intIndex)
                                                                        If objUserProperty.Name.StartsWith("cRMSID") Then
                                                                            bolHasSID = True
                                                                            Exit For
                                                                        End If
                                                                        DisposeObject(objUserProperty)
                                                                    Catch
                                                                    End Try
                                                                Next
                                                                If bolHasSID = False Then
                                                                    Try
                                                                        Dim objUserProperty As Outlook.UserProperty = objMail.UserProperties.Find("cRM")
                                                                        If objUserProperty IsNot Nothing Then
                                                                            objUserProperty.Delete()
                                                                        End If
                                                                        DisposeObject(objUserProperty)
                                                                    Catch
                                                                    End Try
                                                                End If
                                                                'And save the mail unless Communication could not be removed
                                                                objMail.Save()
                                                            End If

                                                        End If
                                                    End If
                                                End With
                                            Next
                                        End If

                                        ' Rows in cRMContactsDataSource have no Check column and
                                        ' are always assigned. They pass through the same
                                        ' CreateSingleDump call and duplicate guard as checked
                                        ' contacts.
                                        If (bolHasErrors = False AndAlso cRMContactsDataSource.Rows.Count > 0) Then
                                            For i As Integer = 0 To cRMContactsDataSource.Rows.Count - 1
                                                With cRMContactsDataSource.Rows(i)
                                                    Dim strSID As String = New clsDumpMail() _
                                                     .CreateSingleDump(
                                                        objMail,
                                                        .GetCellValue("Table").ToString,
                                                        .GetCellValue("SID").ToString,
                                                        strSids,
                                                        objFolderSettings.Folder_ID
                                                    )
                                                    If strSID.Length > 0 Then
                                                        If lstMailSIDs.Contains("'" & strSID & "'") = False Then
                                                            lstMailSIDs.Add("'" & strSID & "'")
                                                            objLogger.Write("Mail-SID added:  " & strSID, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                                            strMailSIDs = String.Join(",", lstMailSIDs.ToArray)
                                                            If lstMailSIDs.Count > 0 Then
                                                                strFirstMailSID = lstMailSIDs(0)
                                                            Else
                                                                strFirstMailSID = ""
                                                            End If
                                                        End If
                                                    End If
                                                End With
                                            Next
                                        End If

                                        'Now try to add at least one communication if no contact is added
                                        If (bolHasErrors = False) AndAlso (ContactDataSource.Rows.Count = 0) AndAlso (cRMContactsDataSource.Rows.Count = 0) AndAlso (lstMailSIDs.Count = 0) Then
                                            Dim strSID As String = New clsDumpMail() _
                                             .CreateSingleDump(
                                                objMail,
                                                "",
                                                "",
                                                strSids,
                                                objFolderSettings.Folder_ID
                                            )
                                            If strSID.Length > 0 Then
                                                lstMailSIDs.Add("'" & strSID & "'")
                                                objLogger.Write("Mail-SID added:  " & strSID, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                                strMailSIDs = String.Join(",", lstMailSIDs.ToArray)
                                                If lstMailSIDs.Count > 0 Then
                                                    strFirstMailSID = lstMailSIDs(0)
                                                Else
                                                    strFirstMailSID = ""
                                                End If
                                            End If
                                        End If

                                        ' Categories and links are written onto existing entries
                                        ' only, so with no SIDs this whole stage is skipped and
                                        ' the mail is saved unchanged.
                                        If strMailSIDs.Length > 0 Then
                                            Dim bolCategoryNeedsFlagging As Boolean = False
                                            'Assign/remove categories, if bolShowCategories
                                            If (bolHasErrors = False) AndAlso bolShowCategories AndAlso (CategoryDataSource.Rows.Count > 0) Then
                                                'Prepare the values for the category assignments
                                                Dim strNow As String = objConnector.objDb.GetSQLDate(Now, True)
                                                Dim strCreator As String = objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_CategoryAss, objConnector.Settings.CategoryAssCreator, False, "", False)
                                                Dim bolCategoryChanged As Boolean = False
                                                'Loop through the categories
                                                For i As Integer = 0 To CategoryDataSource.Rows.Count - 1
                                                    'Make sure to save the existing categories
                                                    Dim strCategories As String = strListSep &
                                                            IsNullOrNothing(objMail.Categories, "").Replace(strListSep & " ", strListSep) &
                                                            strListSep
                                                    Dim strCats2Remove As String = String.Empty
                                                    Dim bolHasChanged As Boolean = False
                                                    With CategoryDataSource.Rows(i)
                                                        Dim strCategoryRecID As String = objConnector.objDb.GetSQLGUID(.GetCellValue("SID").ToString)
                                                        Dim strCategory As String = .GetCellValue("Category").ToString
                                                        ' Every category row is applied to each SID in
                                                        ' lstMailSIDs. The flags declared above are per row,
                                                        ' so changes to the Outlook item happen at most once
                                                        ' per row however many SIDs there are.
                                                        For Each strCommSID As String In lstMailSIDs
                                                            Dim strSql As String = String.Empty
                                                            If .GetCellValue("Check") IsNot DBNull.Value Then
                                                                If .GetCellValue("Check") = True Then
                                                                    'Assign category
                                                                    With objConnector
                                                                        ' In CategoryModel 1, each category is a separate
                                                                        ' row in the assignment table. IF NOT EXISTS skips
                                                                        ' the insert when the pair of communication and
                                                                        ' category is already linked, so repeated clicks add
                                                                        ' no duplicates, and each insert gets a newly
                                                                        ' generated row GUID.
                                                                        If .Settings.CategoryModel = 1 Then
                                                                            strSql = "IF NOT EXISTS (SELECT [" & .Settings.CategoryAssSID & "]" & vbNewLine &
                                                                                     "                 FROM [dbo].[" & .Settings.Table_CategoryAss & "]" & vbNewLine &
                                                                                     "                WHERE ([" & .Settings.CategoryAssRECID_Comm & "] = " & strCommSID & ")" & vbNewLine &
                                                                                     "                  AND ([" & .Settings.CategoryAssRECID_Cat & "] = " & strCategoryRecID & ")" & vbNewLine &
                                                                                     "              )" &
                                                                                     "      INSERT INTO [dbo].[" & .Settings.Table_CategoryAss & "]" & vbNewLine &
                                                                                     "                  ([" & .Settings.CategoryAssSID & "], [" & .Settings.CategoryAssRECID_Comm & "], [" & .Settings.CategoryAssRECID_Cat & "], [" & .Settings.CategoryAssCreator & "], [" & .Settings.CategoryAssCreated & "], [" & .Settings.CategoryAssEditor & "], [" & .Settings.CategoryAssEdited & "])" & vbNewLine &
                                                                                     "           VALUES (" & .objDb.GetSQLGUID(.objDb.New_RowGUID()) & "," &
                                                                                                      strCommSID & "," &
                                                                                                      strCategoryRecID & "," &
                                                                                                      strCreator & "," &
                                                                                                      strNow & "," &
                                                                                                      strCreator & "," &
                                                                                                      strNow & ")"
                                                                        Else
                                                                            ' In every other model, the category is a single
                                                                            ' text column on the communication entry, so writing
                                                                            ' it overwrites the previous value.
                                                                            ' bolCategoryNeedsFlagging makes the outer loop stop
                                                                            ' after this row, which leaves the first checked
                                                                            ' category in row order in the column.
                                                                            bolCategoryNeedsFlagging = True
                                                                            strSql = "UPDATE [dbo].[" & .Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                                     "   SET [" & .Settings.KOMM_Kategorie & "] = '" & strCategory.Replace("'", "''") & "'" & vbNewLine &
                                                                                     " WHERE ([" & .Settings.KOMM_SID & "] = " & strCommSID & ")"
                                                                        End If
                                                                    End With
                                                                    objLogger.Write("Adding category '" & strCategory & "' - SQL: " & strSql, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                                                    Dim oThisIsARemnantOfTheLastCentury As Object = Nothing
                                                                    Dim oAlsoThis As Integer = 0
                                                                    ' Only after the database write succeeds is the
                                                                    ' Outlook item updated: the name is appended if the
                                                                    ' mail has categories but not this one, or set
                                                                    ' directly if it has none. The write does not set
                                                                    ' bolHasErrors when it fails.
                                                                    If objConnector.objDb.Execute_Command(strSql, oThisIsARemnantOfTheLastCentury, oAlsoThis) Then
                                                                        If bolHasChanged = False Then
                                                                            If IsNullOrNothing(objMail.Categories, "").ToString.Length > 0 Then
                                                                                If strCategories.Contains(strListSep & strCategory & strListSep) = False Then
                                                                                    objMail.Categories += strListSep & strCategory
                                                                                End If
                                                                            Else
                                                                                objMail.Categories = strCategory
                                                                            End If
                                                                            bolHasChanged = True
                                                                        End If
                                                                    End If
                                                                Else
                                                                    'Collect categories to be removed
                                                                    If (strCategory.Length > 0) AndAlso
                                                                       strCategories.Contains(strListSep & strCategory & strListSep) Then
                                                                        strCats2Remove &= "," & strCategoryRecID
                                                                        ' Cuts the name out and then strips the wrapping
                                                                        ' separators. For example, with ";" as strListSep,
                                                                        ' ";A;B;" minus A gives ";B;", then "B;", then "B",
                                                                        ' which becomes the mail's new category text.
                                                                        strCategories = strCategories.Replace(strListSep & strCategory & strListSep, strListSep)
                                                                        If strCategories.StartsWith(strListSep) Then
                                                                            strCategories = strCategories.Substring(strListSep.Length)
                                                                        End If
                                                                        If strCategories.EndsWith(strListSep) Then
                                                                            strCategories = strCategories.Substring(0, strCategories.Length - strListSep.Length)
                                                                        End If
                                                                        objMail.Categories = strCategories.Replace(strListSep & strCategory & strListSep, strListSep)
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    End With
                                                    ' strCats2Remove starts with a separator character,
                                                    ' so anything longer than one character holds at
                                                    ' least one collected GUID.
                                                    If strCats2Remove.Length > 1 Then
                                                        'Remove categories unchecked 
                                                        Dim strSql As String = String.Empty
                                                        With objConnector
                                                            ' In the assignment-table model, only the collected
                                                            ' categories are deleted, across all of the mail's
                                                            ' SIDs. In the single-column model, the column is
                                                            ' cleared on all of them, because only one category
                                                            ' can be stored.
                                                            If .Settings.CategoryModel = 1 Then
                                                                strSql = "DELETE" & vbNewLine &
                                                                         "  FROM [dbo].[" & .Settings.Table_CategoryAss & "]" & vbNewLine &
                                                                         " WHERE ([" & .Settings.CategoryAssRECID_Comm & "] IN (" & strMailSIDs & "))" & vbNewLine &
                                                                         "   AND ([" & .Settings.CategoryAssRECID_Cat & "] IN (" & strCats2Remove.Substring(strListSep.Length) & "))"
                                                            Else
                                                                strSql = "UPDATE [dbo].[" & .Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                         "   SET [" & .Settings.KOMM_Kategorie & "] = NULL" & vbNewLine &
                                                                         " WHERE ([" & .Settings.KOMM_SID & "] IN (" & strMailSIDs & "))"
                                                            End If
                                                        End With
                                                        objLogger.Write("Removing all unchecked  categories - SQL: " & strSql, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                                        Dim oThisIsARemnantOfTheLastCentury As Object = Nothing
                                                        Dim oAlsoThis As Integer = 0
                                                        If objConnector.objDb.Execute_Command(strSql, oThisIsARemnantOfTheLastCentury, oAlsoThis) = False Then
                                                            bolHasErrors = True
                                                        End If
                                                    End If
                                                    If bolCategoryNeedsFlagging Then
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            'Assign links
                                            Dim strLinkSql As String = String.Empty
                                            ' Assigned links go either to the first SID only or to
                                            ' every SID, depending on FirstLinkOnly. Link removal
                                            ' further down always uses the full strMailSIDs list.
                                            If objConnector.Settings.FirstLinkOnly Then
                                                strLinkSql = strFirstMailSID
                                            Else
                                                strLinkSql = strMailSIDs
                                            End If
                                            If (bolHasErrors = False) AndAlso LinkDataSource.Rows.Count > 0 Then
                                                For i As Integer = 0 To LinkDataSource.Rows.Count - 1
                                                    With LinkDataSource.Rows(i)
                                                        ' A link row's display name carries its type as a
                                                        ' prefix. For example, "Project: Alpha" matches the
                                                        ' slot whose singular name is "Project". The first
                                                        ' of the ten slots whose prefix matches decides
                                                        ' which columns are used.
                                                        Dim strLinkName As String = .GetCellValue("Name").ToString
                                                        If .GetCellValue("Check") IsNot DBNull.Value Then
                                                            Dim strSql As String = String.Empty
                                                            If .GetCellValue("Check") = True Then
                                                                'Assign links
                                                                With objConnector
                                                                    For intLink As Integer = 1 To 10
                                                                        If strLinkName.StartsWith(.Settings.LINK_Name_Singular(intLink) & ": ", StringComparison.Ordinal) Then
                                                                            ' LINK_Model 0 stores the linked record's SID
                                                                            ' directly in that slot's column on the
                                                                            ' communication entries.
                                                                            If .Settings.LINK_Model(intLink) = 0 Then
                                                                                strSql = "UPDATE [dbo].[" & .Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                                         "   SET [" & .Settings.KOMM_SID_Link(intLink) & "] = " & .objDb.GetSQLGUID(LinkDataSource.Rows(i).GetCellValue("SID").ToString) & vbNewLine &
                                                                                         " WHERE ([" & .Settings.KOMM_SID & "] IN (" & strLinkSql & "))"
                                                                            Else
                                                                                ' Every other model also records the main SID. When
                                                                                ' the slot's link column is a separate column, it
                                                                                ' receives the first sub-record under that main
                                                                                ' record whose person and company IDs equal the
                                                                                ' entry's. A newly generated GUID replaces NULL on
                                                                                ' both sides of each comparison, so two NULLs
                                                                                ' compare equal.
                                                                                Dim strNewSubID As String = .objDb.GetSQLGUID(.objDb.New_RowGUID)
                                                                                Dim strSubMainID As String = .objDb.GetSQLGUID(LinkDataSource.Rows(i).GetCellValue("SID").ToString)
                                                                                strSql = "UPDATE k" & vbNewLine &
                                                                                         "   SET [" & .Settings.LINK_Sub_MAINID(intLink) & "] = " & strSubMainID
                                                                                ' When the link column and the main-ID column are
                                                                                ' the same column, only the main SID is written.
                                                                                ' Adding the sub-record assignment as well would
                                                                                ' name that column twice in one SET.
                                                                                If .Settings.KOMM_SID_Link(intLink) <> .Settings.LINK_Sub_MAINID(intLink) Then
                                                                                    strSql &= vbNewLine &
                                                                                         "     , k.[" & .Settings.KOMM_SID_Link(intLink) & "] = " &
                                                                                              "(SELECT  TOP 1 z.[" & .Settings.LINK_Sub_ID(intLink) & "]" & vbNewLine &
                                                                                               "                                                 FROM [dbo].[" & .Settings.LINK_Sub_Table(intLink) & "] z" & vbNewLine &
                                                                                               "                                                WHERE (z.[" & .Settings.LINK_Sub_MAINID(intLink) & "] = " & strSubMainID & ")" & vbNewLine &
                                                                                               "                                                  AND ((IsNULL(z.[" & .Settings.LINK_PERSID(intLink) & "], " & strNewSubID & ") = IsNULL(k.[" & .Settings.KOMM_SID_Pers & "], " & strNewSubID & "))" & vbNewLine &
                                                                                               "                                                  AND (IsNULL(z.[" & .Settings.LINK_FIRMID(intLink) & "], " & strNewSubID & ") = IsNULL(k.[" & .Settings.KOMM_SID_Firma & "], " & strNewSubID & ")))" & vbNewLine &
                                                                                               "                                              )"
                                                                                End If
                                                                                strSql &= vbNewLine &
                                                                                         "   FROM [dbo].[" & .Settings.Table_KOMMUNIKATION & "] k" & vbNewLine &
                                                                                         " WHERE (k.[" & .Settings.KOMM_SID & "] IN (" & strLinkSql & "))"
                                                                            End If
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                End With
                                                            Else
                                                                'Remove links
                                                                With objConnector.Settings
                                                                    For intLink As Integer = 1 To 10
                                                                        If strLinkName.StartsWith(.LINK_Name_Singular(intLink) & ": ", StringComparison.Ordinal) Then
                                                                            ' Removal mirrors assignment. The direct model
                                                                            ' clears the slot's column, and the sub model clears
                                                                            ' the main-ID column plus the link column when the
                                                                            ' two differ, on every SID the form knows.
                                                                            If .LINK_Model(intLink) = 0 Then
                                                                                strSql = "UPDATE [dbo].[" & .Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                                         "   SET [" & .KOMM_SID_Link(intLink) & "] = NULL" & vbNewLine &
                                                                                         " WHERE ([" & .KOMM_SID & "] IN (" & strMailSIDs & "))"
                                                                            Else
                                                                                'Only remove the sub link
                                                                                strSql = "UPDATE [dbo].[" & .Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                                         "   SET [" & .LINK_Sub_MAINID(intLink) & "] = NULL"
                                                                                If .KOMM_SID_Link(intLink) <> .LINK_Sub_MAINID(intLink) Then
                                                                                    strSql &= vbNewLine &
                                                                                              "     , [" & .KOMM_SID_Link(intLink) & "] = NULL"
                                                                                End If
                                                                                strSql &= vbNewLine &
                                                                                          " WHERE ([" & .KOMM_SID & "] IN (" & strMailSIDs & "))"
                                                                            End If
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                End With
                                                            End If
                                                            ' A link name that matches none of the ten slot
                                                            ' prefixes leaves strSql empty, so that row is
                                                            ' skipped without running anything or being flagged.
                                                            If strSql.Length > 0 Then
                                                                Dim oThisIsARemnantOfTheLastCentury As Object = Nothing
                                                                Dim oAlsoThis As Integer = 0
                                                                If objConnector.objDb.Execute_Command(strSql, oThisIsARemnantOfTheLastCentury, oAlsoThis) = False Then
                                                                    bolHasErrors = True
                                                                End If
                                                            End If
                                                        End If
                                                    End With
                                                Next
                                            End If
                                            ' cRMLinksDataSource rows are always assigned. They
                                            ' are matched to a slot by their source table against
                                            ' LINK_Main_Table instead of by a name prefix, and
                                            ' then use the same two update shapes as the checked
                                            ' links.
                                            If (bolHasErrors = False) AndAlso cRMLinksDataSource.Rows.Count > 0 Then
                                                For i As Integer = 0 To cRMLinksDataSource.Rows.Count - 1
                                                    With cRMLinksDataSource.Rows(i)
                                                        Dim strMainTableName As String = .GetCellValue("Table").ToString
                                                        Dim strSQL As String = String.Empty
                                                        With objConnector
                                                            For intLink As Integer = 1 To 10
                                                                If .Settings.LINK_Main_Table(intLink) = strMainTableName Then
                                                                    If .Settings.LINK_Model(intLink) = 0 Then
                                                                        strSQL = "UPDATE [dbo].[" & .Settings.Table_KOMMUNIKATION & "]" & vbNewLine &
                                                                                 "   SET [" & .Settings.KOMM_SID_Link(intLink) & "] = " & .objDb.GetSQLGUID(cRMLinksDataSource.Rows(i).GetCellValue("SID").ToString) & vbNewLine &
                                                                                 " WHERE ([" & .Settings.KOMM_SID & "] IN (" & strLinkSql & "))"
                                                                    Else
                                                                        Dim strNewSubID As String = .objDb.GetSQLGUID(.objDb.New_RowGUID)
                                                                        Dim strSubMainID As String = .objDb.GetSQLGUID(cRMLinksDataSource.Rows(i).GetCellValue("SID").ToString)
                                                                        strSQL = "UPDATE k" & vbNewLine &
                                                                                 "   SET [" & .Settings.LINK_Sub_MAINID(intLink) & "] = " & strSubMainID
                                                                        If .Settings.KOMM_SID_Link(intLink) <> .Settings.LINK_Sub_MAINID(intLink) Then
                                                                            strSQL &= vbNewLine &
                                                                                 "     , k.[" & .Settings.KOMM_SID_Link(intLink) & "] = " &
                                                                                      "(SELECT  TOP 1 z.[" & .Settings.LINK_Sub_ID(intLink) & "]" & vbNewLine &
                                                                                       "                                                 FROM [dbo].[" & .Settings.LINK_Sub_Table(intLink) & "] z" & vbNewLine &
                                                                                       "                                                WHERE (z.[" & .Settings.LINK_Sub_MAINID(intLink) & "] = " & strSubMainID & ")" & vbNewLine &
                                                                                       "                                                  AND ((IsNULL(z.[" & .Settings.LINK_PERSID(intLink) & "], " & strNewSubID & ") = IsNULL(k.[" & .Settings.KOMM_SID_Pers & "], " & strNewSubID & "))" & vbNewLine &
                                                                                       "                                                  AND (IsNULL(z.[" & .Settings.LINK_FIRMID(intLink) & "], " & strNewSubID & ") = IsNULL(k.[" & .Settings.KOMM_SID_Firma & "], " & strNewSubID & ")))" & vbNewLine &
                                                                                       "                                              )"
                                                                        End If
                                                                        strSQL &= vbNewLine &
                                                                                 "   FROM [dbo].[" & .Settings.Table_KOMMUNIKATION & "] k" & vbNewLine &
                                                                                 " WHERE (k.[" & .Settings.KOMM_SID & "] IN (" & strLinkSql & "))"
                                                                    End If
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End With
                                                        If strSQL.Length > 0 Then
                                                            Dim oThisIsARemnantOfTheLastCentury As Object = Nothing
                                                            Dim oAlsoThis As Integer = 0
                                                            If objConnector.objDb.Execute_Command(strSQL, oThisIsARemnantOfTheLastCentury, oAlsoThis) = False Then
                                                                bolHasErrors = True
                                                            End If
                                                        End If
                                                    End With
                                                Next
                                            End If
                                        End If
                                        ' The mail is saved only when every gated stage succeeded.
                                        ' A failure shows the 000067 message and leaves the
                                        ' selection loop, so the remaining selected mails are not
                                        ' processed.
                                        If bolHasErrors = False Then
                                            objMail.Save()
                                        Else
                                            MyMsgBox(
                                                    GetCultureString("000067"),
                                                    MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal,
                                                    GetCultureString("000070")
                                                )
                                            Exit For
                                        End If
                                    Else
                                        ' This branch is reached only when the path lookup failed.
                                        ' Unlike the later failure, it does not leave the loop, so
                                        ' the next selected mail is still attempted.
                                        MyMsgBox(
                                                GetCultureString("000068"),
                                                MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal,
                                                GetCultureString("000070")
                                            )
                                    End If
                                End If
                                ' Each wrapper is disposed after its mail is handled, before the
                                ' next index is fetched.
                                If objMail IsNot Nothing Then
                                    objMail.Dispose()
                                End If
                            Next

                            bolReload = True
                        End If
                    End If
                    If bolReload Then
                        Try
                            ' Blanking the remembered folder and selection IDs and setting
                            ' bolSelChange makes the current state compare as changed, which the
                            ' log line records as the refresh after assignment. Errors here are
                            ' ignored so they cannot undo the work already saved.
                            objLogger.Write("Clearing last selection due to refresh after assignment", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            strLastFolderID = ""
                            strLastSelectionIDs = ""
                            bolSelChange = True
                        Catch
                        End Try
                    End If
                End If
            Else
                ' Reached when intSelCount is zero. Only the 000069 message is shown, and nothing
                ' is read or written.
                MyMsgBox(
                        GetCultureString("000069"),
                        MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal,
                        GetCultureString("000070")
                    )
            End If
        End If
    End Sub
End Class
