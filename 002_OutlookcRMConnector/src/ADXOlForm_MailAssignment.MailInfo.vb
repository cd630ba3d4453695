Imports Infragistics.Win

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Builds one SQL query for every communication record listed in strMailSIDs and turns each
    ''' returned row into entries in lstMailConcerns and lstMailLinks. Rows are appended, and this
    ''' method never clears either list.
    ''' </summary>
    Private Sub GetMailInfo()

        Dim strQuery As String = String.Empty
        Dim strNAME_LINK As String
        Dim strNAME_DISPLAY As String
        Dim strNAME_ADDON As String


        ' Without any mail SIDs there is nothing to put in the IN list, so no query is built. The
        ' Else branch only logs.
        If lstMailSIDs.Count > 0 Then

            With objConnector.Settings
                ' The fixed select list has seven columns in this order: 0 the communication SID,
                ' 1 the company SID, 2 the person SID, 3 the company name, 4 the person's full
                ' name, 5 the company mail and 6 the person mail. The reading loop below relies on
                ' these ordinals.
                strQuery = "SELECT k.[" & .KOMM_SID & "]" & vbNewLine & _
                           "     , k.[" & .KOMM_SID_Firma & "]" & vbNewLine & _
                           "     , k.[" & .KOMM_SID_Pers & "]" & vbNewLine & _
                           "     , IsNULL(f.[" & .FIRM_Firma1 & "], '') AS [NAME_FIRMA]" & vbNewLine & _
                           "     , LTRIM(RTRIM(IsNULL(p.[" & .PERS_Vorname & "], '') + ' ' + IsNULL(p.[" & .PERS_Name & "], ''))) AS [NAME_PERSON]" & vbNewLine & _
                           "     , IsNULL(f.[" & .FIRM_Mail & "], '') AS [MAIL_FIRMA]" & vbNewLine & _
                           "     , IsNULL(p.[" & .PERS_Mail & "], '') AS [MAIL_PERSON]"

                ' Each configured link slot adds four more columns: the link SID, the main SID,
                ' the display name and the slot number. Unconfigured slots add nothing.
                For i = 1 To 10
                    ' This condition must stay identical to the one in the join loop. Otherwise
                    ' the select list would reference lm/ls aliases that are never joined.
                    If .KOMM_SID_Link(i).Trim.Length > 0 AndAlso .LINK_Main_ID(i).Trim.Length > 0 Then

                        ' The expression is built against the alias lm{i}, which is the main-table
                        ' alias declared in the join loop. Renaming either side breaks the query.
                        strNAME_LINK = objConnector.objDb.GetResultStringFormat(objConnector.Settings.LINK_Main_Table(i) _
                                                                              , "lm" & i.ToString & ".[" & .LINK_Identifier(i) & "]" _
                                                                              , GetCultureString("000052") _
                                                                              , "x" _
                                                                              , "" _
                                                                              , 0 _
                                                                              )

                        strNAME_DISPLAY = objConnector.objDb.GetResultStringFormat(objConnector.Settings.LINK_Main_Table(i) _
                                                                                 , "lm" & i.ToString & ".[" & .LINK_Info1(i) & "]" _
                                                                                 , GetCultureString("000052") _
                                                                                 , "x" _
                                                                                 , "" _
                                                                                 , 0 _
                                                                                 )

                        strNAME_ADDON = String.Empty

                        ' When an Info1 column is configured, the display name is the identifier
                        ' and the info value joined by a space. The CAST to nvarchar(4000) lets
                        ' non-text columns be concatenated. LTRIM/RTRIM remove the space when one
                        ' part is NULL.
                        If .LINK_Info1(i).Length > 0 AndAlso strNAME_DISPLAY.Length > 0 Then
                            strNAME_ADDON = "     , LTRIM(RTRIM(IsNULL(CAST(" & strNAME_LINK & " AS nvarchar(4000)), '') + ' ' + IsNULL(CAST(" & strNAME_DISPLAY & " AS nvarchar(4000)), ''))) AS [NAME_LINK" & i.ToString & "]"
                        Else
                            strNAME_ADDON = "     , LTRIM(RTRIM(IsNULL(CAST(" & strNAME_LINK & " AS nvarchar(4000)), ''))) AS [NAME_LINK" & i.ToString & "]"
                        End If

                        ' In the m:m model there is no sub table, so LINK_MAINSID_i is selected as
                        ' NULL. In the 1:n model it is read from the sub table ls{i}.
                        strQuery += vbNewLine & _
                                    "     , k.[" & .KOMM_SID_Link(i) & "]" & vbNewLine & _
                                    "     , " & IIf(.LINK_Model(i) = False, "NULL", "ls" & i.ToString & ".[" & .LINK_Sub_MAINID(i) & "]") & " AS [LINK_MAINSID_" & i.ToString & "]" & vbNewLine & _
                                    strNAME_ADDON & vbNewLine & _
                                    "     , " & i.ToString & " AS [LINK_INDEX" & i.ToString & "]"
                    End If
                Next


                strQuery += vbNewLine & _
                            "  FROM [dbo]." & "[" & .Table_KOMMUNIKATION & "] k" & vbNewLine & _
                            "  LEFT JOIN [dbo]." & "[" & .Table_FIRMEN & "] f ON f.[" & .FIRM_SID & "] = k.[" & .KOMM_SID_Firma & "]" & vbNewLine & _
                            "  LEFT JOIN [dbo]." & "[" & .Table_PERSONEN & "] p ON p.[" & .PERS_SID & "] = k.[" & .KOMM_SID_Pers & "]"


                For i = 1 To 10
                    If .KOMM_SID_Link(i).Trim.Length > 0 AndAlso .LINK_Main_ID(i).Trim.Length > 0 Then

                        ' With the m:m model the main table joins straight to the link SID stored
                        ' on the communication record. With 1:n the sub table is joined first, and
                        ' the main table is reached through the sub table's main-ID column. LEFT
                        ' JOINs keep the communication row even when no link target exists.
                        If .LINK_Model(i) = False Then
                            'Modell = False, also m:m
                            Dim strTEL_Link As String = "lm" & i.ToString
                            strQuery += vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Main_Table(i) & "] " & strTEL_Link & " ON " & strTEL_Link & ".[" & .LINK_Main_ID(i) & "] = k.[" & .KOMM_SID_Link(i) & "]"
                        Else
                            'Modell = True, also LINK = 1:n
                            Dim strTEL_Link_Sub As String = "ls" & i.ToString
                            Dim strTEL_Link As String = "lm" & i.ToString
                            strQuery += vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Sub_Table(i) & "] " & strTEL_Link_Sub & " ON " & strTEL_Link_Sub & ".[" & .LINK_Sub_ID(i) & "] = k.[" & .KOMM_SID_Link(i) & "]"
                            strQuery += vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Main_Table(i) & "] " & strTEL_Link & " ON " & strTEL_Link & ".[" & .LINK_Main_ID(i) & "] = " & strTEL_Link_Sub & ".[" & .LINK_Sub_MAINID(i) & "]"

                        End If
                    End If
                Next


                ' The WHERE clause splices strMailSIDs into the statement as an IN list, so that
                ' field must already hold a valid SQL value list.
                strQuery += vbNewLine & " WHERE (k.[" & .KOMM_SID & "] IN (" & strMailSIDs & "))"
            End With


            objLogger.Write("Requesting mail infos from cRM by query = " & strQuery, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_TRACE, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)


            Dim objReader As New clsSQL_Reader(objConnector.objDb, 0)

            Try

                ' SingleResult is passed because the statement returns exactly one result set.
                objReader.Get_QueryResult(strQuery, CommandBehavior.SingleResult)

                With objReader
                    If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows = True Then

                        While .ResultSet.Read


                            ' Each value goes through IsNullOrNothing with an empty default, so
                            ' DBNull columns become empty strings before trimming.
                            Dim strSID_Komm As String = IsNullOrNothing(.ResultSet(0), "").ToString.Trim
                            objLogger.Write("Communication record found with [" & objConnector.Settings.KOMM_SID & "] = " & strSID_Komm, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_TRACE, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)


                            Dim strSID_Firma As String = IsNullOrNothing(.ResultSet(1), "").ToString.Trim
                            Dim strSID_Person As String = IsNullOrNothing(.ResultSet(2), "").ToString.Trim
                            ' The contact name starts from column 4, the person name. If that is
                            ' empty, the company name from column 3 is used instead; otherwise the
                            ' company name is appended after a space. The value passed as company
                            ' falls back from column 6 to column 5 when column 6 is empty.
                            Dim strNAME_CONTACT As String = IsNullOrNothing(.ResultSet(4), "").ToString.Trim
                            Dim strNAME_COMPANY As String = IsNullOrNothing(.ResultSet(6), "").ToString.Trim

                            ' Every concern is created with boolChecked set to False and
                            ' boolBeginAdd2 set to True. These are fixed values, not values read
                            ' from the row.
                            Dim boolChecked As Boolean = False
                            Dim boolBeginAdd2 As Boolean = True

                            If strNAME_CONTACT.Length = 0 Then
                                strNAME_CONTACT = IsNullOrNothing(.ResultSet(3), "").ToString.Trim
                            Else
                                strNAME_CONTACT &= " " & IsNullOrNothing(.ResultSet(3), "").ToString.Trim
                            End If

                            If strNAME_COMPANY.Length = 0 Then
                                strNAME_COMPANY = IsNullOrNothing(.ResultSet(5), "").ToString.Trim
                            End If

                            ' A row that has neither a company SID nor a person SID produces no
                            ' MailConcern. It is still scanned for links below.
                            If strSID_Firma.Length > 0 Or strSID_Person.Length > 0 Then
                                lstMailConcerns.Add(New MailConcern(strSID_Komm, strSID_Person, strSID_Firma, strNAME_CONTACT.Trim, strNAME_COMPANY, boolChecked, boolBeginAdd2))
                            Else
                                objLogger.Write("No contact SIDs in current record", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_TRACE, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If

                            ' The link block for slot i starts at 6 + 3*(i-1) + i, which is 4i +
                            ' 3. So slot 1 reads columns 7–10 and slot 2 reads columns 11–14. This
                            ' matches the select list only while the configured slots are
                            ' consecutive from 1.
                            Dim intColumn As Integer = 6
                            For i = 1 To 10
                                ' This bound stops reading past the configured links. With one
                                ' link FieldCount is 11: the check for i=1 asks for at least 9 and
                                ' passes, and the check for i=2 asks for at least 13 and fails.
                                If .ResultSet.FieldCount >= intColumn + 2 + i Then
                                    Dim strSID_RecordLink As String = IsNullOrNothing(.ResultSet(intColumn + i), "").ToString.Trim
                                    Dim strNAME_RecordLink As String = IsNullOrNothing(.ResultSet(intColumn + 1 + i), "").ToString.Trim
                                    Dim strNAME_LINK_MODEL As String = IsNullOrNothing(.ResultSet(intColumn + 2 + i), "").ToString.Trim
                                    ' MailLink receives the link SID, the display name (the third
                                    ' column of the block), the slot number and the main SID (the
                                    ' second column of the block), in that argument order.
                                    Dim intINDEX_LINK As Integer = CInt(IsNullOrNothing(.ResultSet(intColumn + 3 + i), 0))
                                    ' A link whose SID is empty, as happens when the LEFT JOIN
                                    ' found nothing, is skipped.
                                    If strSID_RecordLink.Length > 0 Then
                                        lstMailLinks.Add(New MailLink(strSID_Komm, strSID_RecordLink, strNAME_LINK_MODEL, intINDEX_LINK, strNAME_RecordLink))
                                    End If
                                End If
                                ' Adding 3 here plus 1 from the next i advances exactly four
                                ' columns per slot.
                                intColumn += 3
                            Next

                        End While

                    Else
                        objLogger.Write("No records found for query = " & strQuery, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_TRACE, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                    End If
                End With

            Catch ex As System.Exception

                ' A failed query is logged and the method returns. Anything already added to the
                ' lists stays there.
                objLogger.Write(ex, "Query failed: " & strQuery, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Return
            Finally
                ' The Finally block also runs on the Return in the Catch, so the reader is closed
                ' and disposed on every path once it has been created.
                If Not objReader Is Nothing Then
                    objReader.Close()
                    objReader.Dispose()
                    objReader = Nothing
                    GC.Collect()
                End If
            End Try

        Else
            objLogger.Write("No Db-SIDs found in current mail", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_TRACE, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Return

        End If

    End Sub

    ''' <summary>
    ''' Switches the search dropdown to match the active tab. Categories has no search, so the
    ''' button is disabled and the menu is left unchanged. Contacts rebuilds the menu in mode 1 and
    ''' Links in mode 2. Any other key changes nothing.
    ''' </summary>
    Private Sub UltraTabControl1_SelectedTabChanged(sender As Object, e As UltraWinTabControl.SelectedTabChangedEventArgs) Handles UltraTabControl1.SelectedTabChanged

        If Not Me.UltraTabControl1.ActiveTab Is Nothing Then
            Select Case Me.UltraTabControl1.ActiveTab.Key

                Case "Categories"
                    uddbSearch.Enabled = False
                    Return

                Case "Contacts"
                    uddbSearch.Enabled = True
                    CreateSearchMenu(1)

                Case "Links"
                    uddbSearch.Enabled = True
                    CreateSearchMenu(2)

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the popup menu shown by uddbSearch. Mode 1 produces person and company search
    ''' entries, and mode 2 produces one entry per configured link slot. Any other value leaves a
    ''' popup with no buttons.
    ''' </summary>
    Public Sub CreateSearchMenu(ByVal Mode As Integer)

        Dim DPmainMenuSearch = New Infragistics.Win.UltraWinToolbars.PopupMenuTool("PopupMenuTool1")

        ' Every rebuild reuses the keys PopupMenuTool1 and ButtonTool{n}, so the manager's tool
        ' collection is emptied first.
        UltraToolbarsManager1.Tools.Clear()

        DPmainMenuSearch.SharedProps.Caption = "PopupMenuTool1"
        Me.UltraToolbarsManager1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {DPmainMenuSearch})

        Select Case Mode
            Case 1 'Contact

                ' Mode 1 always creates exactly two buttons: ButtonTool1 for persons and
                ' ButtonTool2 for companies.
                For i = 1 To 2
                    Dim strCaption As String = String.Empty
                    Dim ImgCaption As Image = Nothing

                    Select Case i
                        Case 1
                            strCaption = GetCultureString("000053")
                            ImgCaption = My.Resources.Persons_16x16

                        Case 2
                            strCaption = GetCultureString("000054")
                            ImgCaption = My.Resources.Company_16x16
                    End Select

                    Dim DPsearchButton = New Infragistics.Win.UltraWinToolbars.ButtonTool("ButtonTool" & i.ToString)
                    With DPsearchButton.SharedProps
                        .Caption = strCaption
                        .AppearancesSmall.Appearance.Image = ImgCaption
                        .DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText

                    End With
                    ' The button is registered with the toolbars manager and then added to the
                    ' popup's own tool list, which is what makes it appear in the menu.
                    Me.UltraToolbarsManager1.Tools.Add(DPsearchButton)
                    DPmainMenuSearch.Tools.Add(DPsearchButton)
                Next

            Case 2 'Verknüpfung

                Dim strCaption As String = String.Empty
                Dim ImgCaption As Image = Nothing

                For i = 1 To 10

                    With objConnector.Settings
                        ' Only KOMM_SID_Link is checked here, not LINK_Main_ID, so this test is
                        ' looser than the one used when building the query. The button key keeps
                        ' the slot number: for example, slot 3 becomes ButtonTool3 even if slots 1
                        ' and 2 are empty.
                        If .KOMM_SID_Link(i).Length > 0 Then
                            strCaption = .LINK_Name_Plural(i)
                            ImgCaption = My.Resources.Link_16x16

                            Dim DPsearchButton = New Infragistics.Win.UltraWinToolbars.ButtonTool("ButtonTool" & i.ToString)
                            With DPsearchButton.SharedProps
                                .Caption = strCaption
                                .AppearancesSmall.Appearance.Image = ImgCaption
                                .DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
                            End With
                            Me.UltraToolbarsManager1.Tools.Add(DPsearchButton)
                            DPmainMenuSearch.Tools.Add(DPsearchButton)
                        End If
                    End With

                Next

        End Select

        ' Binds the dropdown button to the popup by its key and provider. The key must match the
        ' one given to the PopupMenuTool above.
        uddbSearch.PopupItemKey = "PopupMenuTool1"
        uddbSearch.PopupItemProvider = Me.UltraToolbarsManager1
        uddbSearch.UseOsThemes = DefaultableBoolean.False

    End Sub

End Class
