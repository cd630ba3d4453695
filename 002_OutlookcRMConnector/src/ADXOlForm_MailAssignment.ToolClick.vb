' Lets the user pick CRM records from the toolbar and attach them to the current mail's assignment
' lists: contact persons, companies, or one of up to ten configured link types. The clicked tool's
' caption chooses a branch. Each branch builds a SQL SELECT from table and column names held in
' objConnector.Settings, optionally restricts it through the rights table function, and leaves out
' records already held in lstMailConcerns or lstMailLinks. The query goes to a frmSelectcRMRecord
' dialog through LoadData. The chosen rows are written into cRMContactsDataSource and
' lstMailConcerns for persons and companies, or into cRMLinksDataSource for links, so a later
' click on the same tool no longer offers records assigned this way.
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports AddinExpress.OL
Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' Runs on the UI thread and shows a wait cursor while it works. When no branch produces a
    ''' query, the dialog is skipped and only the cursor is reset. That happens when the caption
    ''' matches no configured link name, or when the link type needs mail concerns and there are
    ''' none.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick

        ' Collects the names of the result columns that hold record SIDs and hands them unchanged
        ' to LoadData. The key column is always first. For persons it is followed by the company
        ' SID and REL_Emp columns, for firms by REL_Emp, and for links there is only the main ID.
        Dim RecordSIDs As New List(Of String)
        Dim Query As String = String.Empty
        ' Only the link branch fills this. It is the same SELECT as Query, including the rights
        ' restriction and ORDER BY, but without the exclusion of already linked records and
        ' without the person/company filter. For persons and firms it is still empty when passed
        ' to LoadData.
        Dim FullQuery As String = String.Empty
        Dim cnt As Integer
        Dim Message As String = String.Empty
        ' The list_ variables and prefix_IdentifierColumn name the result columns that the
        ' selection handling reads from each chosen grid row. Each branch sets only the ones its
        ' own handling reads: list_CompanySID and the prefix column are read only for persons, and
        ' list_Mail only for persons and firms.
        Dim list_SID As String = String.Empty
        Dim list_Table As String = String.Empty
        Dim prefix_IdentifierColumn As String = String.Empty
        Dim list_IDFirst As String = String.Empty
        Dim list_IDSecond As String = String.Empty
        Dim list_Mail As String = String.Empty
        Dim list_CompanySID As String = String.Empty
        Dim CompleteColName As String = String.Empty
        ' Records whether "ORDER BY" has already been written, so that later sort columns are
        ' appended with a comma instead of a second ORDER BY keyword.
        Dim HadOrdered As Boolean = False
        ' True for persons and companies and left False for links. After a ShowForm dialog it
        ' decides whether SelectedRecords or the single SelectedRecord is read.
        Dim MultiSelect As Boolean = False
        ' Tools are identified by their displayed caption. The Select Case below compares it with
        ' the same culture strings used for the captions, and for links with the configured plural
        ' link names.
        Dim GetID As String = CType(e.Tool.SharedProps, ToolPropsBase).Caption
        ' Keyword used to open the next filter. It stays " WHERE " until some WHERE clause has
        ' been written, then becomes " AND " so later filters extend it; in the link branch the
        ' person/company filter can also change it to " OR ".
        Dim QueryStart As String = " WHERE "

        ' The cursor is set back at the very end, after the dialog has closed and all selected
        ' rows are processed.
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Select Case GetID
            ' Contact persons: multi-selection is allowed, the display text is salutation plus
            ' first name plus name, and the mail and company SID columns are kept for the
            ' MailConcern created per chosen row.
            Case GetCultureString("000053") ' Ansprechpartner
                Message = GetCultureString("000055")
                MultiSelect = True
                With objConnector.Settings
                    list_SID = .PERS_SID
                    list_Table = .Table_PERSONEN
                    prefix_IdentifierColumn = .PERS_Anrede
                    list_IDFirst = .PERS_Vorname
                    list_IDSecond = .PERS_Name
                    list_Mail = .PERS_Mail
                    list_CompanySID = .PERS_SID_Firma

                    ' The person key column is always the first entry, matching the first column
                    ' of the SELECT below.
                    RecordSIDs.Add(.PERS_SID)
                    Query = "SELECT p.[" & .PERS_SID & "]" & vbNewLine

                    ' Walks the 30 person column settings in a fixed order, which is also the
                    ' column order of the result. A setting left empty is skipped. For example, if
                    ' only PERS_Anrede and PERS_Name are set, the list becomes the SID, then ",
                    ' p.[Anrede column]" and ", p.[Name column]".
                    For cnt = 1 To 30
                        Dim tmpSegment As String = String.Empty
                        Select Case cnt
                            Case 1 : tmpSegment = .PERS_Anrede
                            Case 2 : tmpSegment = .PERS_Titel
                            Case 3 : tmpSegment = .PERS_Grade
                            Case 4 : tmpSegment = .PERS_Vorname
                            Case 5 : tmpSegment = .PERS_Name
                            Case 6 : tmpSegment = .PERS_Grad
                            Case 7 : tmpSegment = .PERS_Position
                            Case 8 : tmpSegment = .PERS_Abteilung
                            Case 9 : tmpSegment = .PERS_Telefon
                            Case 10 : tmpSegment = .PERS_Telefax
                            Case 11 : tmpSegment = .PERS_Mobil
                            Case 12 : tmpSegment = .PERS_PRIV_Telefon
                            Case 13 : tmpSegment = .PERS_PRIV_Telefax
                            Case 14 : tmpSegment = .PERS_Mail
                            Case 15 : tmpSegment = .PERS_PRIV_Web
                            Case 16 : tmpSegment = .PERS_Geburtstag
                            Case 17 : tmpSegment = .PERS_Kategorie
                            Case 18 : tmpSegment = .PERS_PRIV_Strasse
                            Case 19 : tmpSegment = .PERS_PRIV_Postfach
                            Case 20 : tmpSegment = .PERS_PRIV_PLZ
                            Case 21 : tmpSegment = .PERS_PRIV_Ort
                            Case 22 : tmpSegment = .PERS_PRIV_Land
                            Case 23 : tmpSegment = .PERS_SONST_Strasse
                            Case 24 : tmpSegment = .PERS_SONST_Postfach
                            Case 25 : tmpSegment = .PERS_SONST_PLZ
                            Case 26 : tmpSegment = .PERS_SONST_Ort
                            Case 27 : tmpSegment = .PERS_SONST_Land
                            Case 28 : tmpSegment = .PERS_Sprache
                            Case 29 : tmpSegment = .PERS_SID_Firma
                            Case 30 : tmpSegment = .PERS_REL_Emp
                        End Select
                        If tmpSegment.Length > 0 Then
                            Query = Query & "     , p.[" & tmpSegment & "]" & vbNewLine

                            ' The cases are compared by value, so any selected column whose name
                            ' equals the company SID or REL_Emp setting is added to RecordSIDs
                            ' after the key.
                            Select Case tmpSegment
                                Case .PERS_SID_Firma, .PERS_REL_Emp
                                    RecordSIDs.Add(tmpSegment)
                            End Select

                        End If
                    Next
                    Query = Query & "  FROM [dbo].[" & .Table_PERSONEN & "] p"

                    ' With RightsFunction, an INNER JOIN keeps only rows whose SID the rights
                    ' table function returns for this table, the current CRM user and 'OLC'. With
                    ' InListOperator, a WHERE instead leaves out the SIDs it returns and switches
                    ' QueryStart to AND so the next filter extends that WHERE. Any other setting
                    ' adds no restriction. The user name is quoted through GetSQLString, while the
                    ' table name is inlined in quotes.
                    Select Case objConnector.Settings.Db_RightsFunction
                        Case enumRightsFunction.RightsFunction
                            Query = Query & vbNewLine & "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .Table_PERSONEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')) r ON r.[SID] = p.[" & .PERS_SID & "]"
                        Case enumRightsFunction.InListOperator
                            Query = Query & vbNewLine _
                                    & " WHERE (p.[" & .PERS_SID & "] NOT IN (" _
                                    & "SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .Table_PERSONEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')))"
                            QueryStart = " AND "
                    End Select

                    ' Leaves out persons already assigned to the mail. With concerns holding
                    ' person SIDs A and B and no rights WHERE, the text appended is " WHERE
                    ' (p.[SID column] NOT IN ('A','B'))". Concerns with an empty PersonSID, such
                    ' as pure company concerns, add nothing.
                    If lstMailConcerns.Count > 0 Then
                        Dim exists As String = String.Empty

                        For Each m As MailConcern In lstMailConcerns
                            If m.PersonSID.Length > 0 Then
                                ' exists is both the "clause already opened" flag and the
                                ' separator: it is empty before the first SID, so the NOT IN
                                ' opening is written once, and it is a comma afterwards.
                                If exists.Length = 0 Then Query = Query & vbNewLine _
                                    & QueryStart & "(p.[" & .PERS_SID & "] NOT IN ("
                                ' Single quotes inside the SID are doubled so that it stays one
                                ' SQL string literal; a SID ab'c is written as 'ab''c'.
                                Query = Query & exists & "'" & m.PersonSID.Replace("'", "''") & "'"
                                exists = ","
                            End If
                        Next

                        ' The clause is closed only if it was opened. If every concern had an
                        ' empty PersonSID, the query gets no NOT IN at all instead of an empty
                        ' list.
                        If exists.Length > 0 Then
                            Query = Query & "))"
                        End If
                    End If

                    ' Sorts by name and then first name. If the name setting is empty, the first
                    ' name alone opens the ORDER BY, and with both empty the result is unsorted.
                    If .PERS_Name.Length > 0 Then
                        Query = Query & vbNewLine _
                            & "ORDER BY p.[" & .PERS_Name & "]"
                        HadOrdered = True
                    End If
                    If .PERS_Vorname.Length > 0 Then
                        If HadOrdered Then
                            Query = Query _
                                & vbNewLine & "       , p.[" & .PERS_Vorname & "]"
                        Else
                            Query = Query & vbNewLine _
                                & "ORDER BY p.[" & .PERS_Vorname & "]"
                        End If
                    End If
                End With
            ' Companies: multi-selection is allowed, the display text is company name plus city,
            ' and no salutation or company SID column is needed.
            Case GetCultureString("000054") ' Firmen
                Message = GetCultureString("000056")
                MultiSelect = True
                With objConnector.Settings
                    list_SID = .FIRM_SID
                    list_Table = .Table_FIRMEN
                    list_IDFirst = .FIRM_Firma1
                    list_IDSecond = .FIRM_Ort
                    list_Mail = .FIRM_Mail

                    RecordSIDs.Add(.FIRM_SID)
                    Query = "SELECT f.[" & .FIRM_SID & "]" & vbNewLine

                    For cnt = 1 To 16
                        Dim tmpSegment As String = String.Empty
                        Select Case cnt
                            Case 1 : tmpSegment = .FIRM_Firma1
                            Case 2 : tmpSegment = .FIRM_Firma2
                            Case 3 : tmpSegment = .FIRM_Firma3
                            Case 4 : tmpSegment = .FIRM_Number
                            Case 5 : tmpSegment = .FIRM_Telefon1
                            Case 6 : tmpSegment = .FIRM_Telefon2
                            Case 7 : tmpSegment = .FIRM_Telefax1
                            Case 8 : tmpSegment = .FIRM_Mail
                            Case 9 : tmpSegment = .FIRM_Web
                            Case 10 : tmpSegment = .FIRM_Kategorie
                            Case 11 : tmpSegment = .FIRM_Strasse
                            Case 12 : tmpSegment = .FIRM_Postfach
                            Case 13 : tmpSegment = .FIRM_PLZ
                            Case 14 : tmpSegment = .FIRM_Ort
                            Case 15 : tmpSegment = .FIRM_Land
                            Case 16 : tmpSegment = .FIRM_REL_Emp
                        End Select
                        If tmpSegment.Length > 0 Then
                            Query = Query & "     , f.[" & tmpSegment & "]" & vbNewLine

                            ' For firms only the REL_Emp column joins the key in RecordSIDs.
                            Select Case tmpSegment
                                Case .FIRM_REL_Emp
                                    RecordSIDs.Add(tmpSegment)
                            End Select

                        End If
                    Next
                    Query = Query & "  FROM [dbo].[" & .Table_FIRMEN & "] f"

                    ' Same rights restriction as for persons, here applied to the firm table with
                    ' alias f.
                    Select Case objConnector.Settings.Db_RightsFunction
                        Case enumRightsFunction.RightsFunction
                            Query = Query & vbNewLine & "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .Table_FIRMEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')) r ON r.[SID] = f.[" & .FIRM_SID & "]"
                        Case enumRightsFunction.InListOperator
                            Query = Query & vbNewLine _
                                    & " WHERE (f.[" & .FIRM_SID & "] NOT IN (" _
                                    & "SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .Table_FIRMEN & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')))"
                            QueryStart = " AND "
                    End Select


                    ' Leaves out every company SID held by a mail concern. Person concerns also
                    ' carry their company SID, so assigning a person also hides that person's
                    ' company from this list.
                    If lstMailConcerns.Count > 0 Then
                        Dim exists As String = String.Empty

                        For Each m As MailConcern In lstMailConcerns
                            If m.CompanySID.Length > 0 Then
                                If exists.Length = 0 Then Query = Query & vbNewLine _
                                    & QueryStart & "(f.[" & .FIRM_SID & "] NOT IN ("
                                Query = Query & exists & "'" & m.CompanySID.Replace("'", "''") & "'"
                                exists = ","
                            End If
                        Next

                        If exists.Length > 0 Then
                            Query = Query & "))"
                        End If
                    End If

                    ' Sort order is company name, postal code, city. Each empty setting is
                    ' skipped, and the first non-empty one writes the ORDER BY keyword.
                    If .FIRM_Firma1.Length > 0 Then
                        Query = Query & vbNewLine _
                            & "ORDER BY f.[" & .FIRM_Firma1 & "]"
                        HadOrdered = True
                    End If
                    If .FIRM_PLZ.Length > 0 Then
                        If HadOrdered Then
                            Query = Query & vbNewLine _
                                & "       , f.[" & .FIRM_PLZ & "]"
                        Else
                            Query = Query & vbNewLine _
                                & "ORDER BY f.[" & .FIRM_PLZ & "]"
                            HadOrdered = True
                        End If
                    End If
                    If .FIRM_Ort.Length > 0 Then
                        If HadOrdered Then
                            Query = Query & vbNewLine _
                                & "       , f.[" & .FIRM_Ort & "]"
                        Else
                            Query = Query & vbNewLine _
                                & "ORDER BY f.[" & .FIRM_Ort & "]"
                        End If
                    End If
                End With
            ' Matches the caption against the plural names of the ten link slots. The first
            ' matching slot is used and the loop ends. Without a match, Query stays empty and no
            ' dialog is shown.
            Case Else 'At this point, we must have either a Objekt, a Contract or another custom Link
                For cnt = 1 To 10
                    If objConnector.Settings.LINK_Name_Plural(cnt) = GetID Then
                        With objConnector.Settings
                            ' A link type with a non-zero model is filtered through persons and
                            ' companies of the mail, so without any mail concern there is nothing
                            ' to search with. Only an information box is shown and Query stays
                            ' empty.
                            If .LINK_Model(cnt) <> 0 AndAlso lstMailConcerns.Count = 0 Then
                                MyMsgBox(GetCultureString("000058"), MsgBoxStyle.Information, GetCultureString("000059"))
                            Else
                                list_SID = .LINK_Main_ID(cnt)
                                list_Table = .LINK_Main_Table(cnt)
                                GetID = .LINK_Name_Plural(cnt)

                                RecordSIDs.Add(list_SID)
                                ' DISTINCT keeps one row per main record when the join with the
                                ' sub table finds several sub rows for the same main ID.
                                FullQuery = "SELECT DISTINCT m.[" & list_SID & "]" & vbNewLine

                                ' The message template's @assignment placeholder gets the singular
                                ' link name.
                                Message = GetCultureString("000060").Replace("@assignment", .LINK_Name_Singular(cnt))
                                list_IDFirst = .LINK_Identifier(cnt)
                                list_IDSecond = .LINK_Info1(cnt)

                                ' Selects identifier, three info columns and the completion
                                ' column. The completion column is wrapped in IsNULL(...,0) under
                                ' its own name so it never comes back NULL.
                                For i As Integer = 1 To 5
                                    Dim tmpSegment As String = String.Empty
                                    Select Case i
                                        Case 1 : tmpSegment = .LINK_Identifier(cnt)
                                        Case 2 : tmpSegment = .LINK_Info1(cnt)
                                        Case 3 : tmpSegment = .LINK_Info2(cnt)
                                        Case 4 : tmpSegment = .LINK_Info3(cnt)
                                        Case 5 : tmpSegment = .LINK_Complete(cnt) : CompleteColName = tmpSegment
                                    End Select
                                    If tmpSegment.Length > 0 Then
                                        ' CompleteColName is set only in the fifth pass and is
                                        ' empty before, and empty segments are skipped, so the
                                        ' first four columns can never take the IsNULL form.
                                        If tmpSegment = CompleteColName Then
                                            FullQuery = FullQuery & "     , IsNULL(m.[" & tmpSegment & "], 0) AS [" & tmpSegment & "]" & vbNewLine
                                        Else
                                            FullQuery = FullQuery & "     , m.[" & tmpSegment & "]" & vbNewLine
                                        End If
                                    End If
                                Next
                                FullQuery = FullQuery & "  FROM [dbo].[" & .LINK_Main_Table(cnt) & "] m"
                                ' Non-zero models join the sub table on its main-ID column. The
                                ' exclusion and person/company filters below then test columns of
                                ' s instead of m.
                                If .LINK_Model(cnt) <> 0 Then
                                    FullQuery = FullQuery & vbNewLine _
                                        & "  INNER JOIN [dbo].[" & .LINK_Sub_Table(cnt) & "] s ON s.[" & .LINK_Sub_MAINID(cnt) & "] = m.[" & .LINK_Main_ID(cnt) & "]"
                                End If

                                ' Same rights restriction as for persons and firms, applied to the
                                ' link's main table.
                                Select Case objConnector.Settings.Db_RightsFunction
                                    Case enumRightsFunction.RightsFunction
                                        FullQuery = FullQuery & vbNewLine & "    INNER JOIN (SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .LINK_Main_Table(cnt) & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')) r ON r.[SID] = m.[" & .LINK_Main_ID(cnt) & "]"
                                    Case enumRightsFunction.InListOperator
                                        FullQuery = FullQuery & vbNewLine _
                                                & " WHERE (m.[" & .LINK_Main_ID(cnt) & "] NOT IN (" _
                                                & "SELECT [SID] FROM [dbo].[cmbt_WELROTRA_tf_Berechtigungen] ('" & .LINK_Main_Table(cnt) & "', " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 0) & ", 'OLC')))"
                                        QueryStart = " AND "
                                End Select

                                ' From here on, filters are added only to Query; FullQuery stays
                                ' without them and receives only the ORDER BY further down.
                                Query = FullQuery
                                ' Leaves out links already on the mail, comparing m's main ID for
                                ' model 0 and s's sub ID otherwise. Once the clause is written,
                                ' QueryStart becomes AND so the person/company filter is combined
                                ' with it.
                                If lstMailLinks.Count > 0 Then
                                    Dim exists As String = String.Empty

                                    For Each m As MailLink In lstMailLinks
                                        If m.LinkSID.Length > 0 Then
                                            If exists.Length = 0 Then Query += vbNewLine _
                                                & QueryStart & "(" _
                                                & IIf(.LINK_Model(cnt) = 0, "m", "s") & ".[" _
                                                & IIf(.LINK_Model(cnt) = 0, .LINK_Main_ID(cnt), .LINK_Sub_ID(cnt)) _
                                                & "] NOT IN ("
                                            Query += exists & "'" & m.LinkSID.Replace("'", "''") & "'"
                                            exists = ","
                                        End If
                                    Next

                                    If exists.Length > 0 Then
                                        Query += "))"
                                        QueryStart = " AND "
                                    End If
                                End If

                                ' With person SIDs P1 and company SID C1, and the WHERE already
                                ' open, the result is " AND ((s.[pers] IN ('P1')) OR (s.[firm] IN
                                ' ('C1')))". The person part leaves its outer parenthesis open;
                                ' the company part is joined with OR and then the outer
                                ' parenthesis is closed.
                                Dim personLinks_exists As Boolean = False
                                If lstMailConcerns.Count > 0 Then
                                    Dim exists As String = String.Empty

                                    For Each m As MailConcern In lstMailConcerns
                                        If m.PersonSID.Length > 0 Then
                                            personLinks_exists = True
                                            If exists.Length = 0 Then Query += vbNewLine _
                                                & QueryStart & "((" _
                                                & IIf(.LINK_Model(cnt) = 0, "m", "s") & ".[" _
                                                & .LINK_PERSID(cnt) _
                                                & "] IN ("
                                            Query += exists & "'" & m.PersonSID.Replace("'", "''") & "'"
                                            exists = ","
                                        End If
                                    Next

                                    ' The person part wrote "((" and the IN's "(" but closes only
                                    ' two. Setting QueryStart to OR makes a following company list
                                    ' an alternative inside that open group.
                                    If personLinks_exists Then
                                        Query += "))"
                                        QueryStart = " OR "
                                    End If
                                End If

                                ' Without person SIDs, QueryStart still holds WHERE or AND, so the
                                ' company list stands alone and is balanced on its own as "(col IN
                                ' (...))".
                                If lstMailConcerns.Count > 0 Then
                                    Dim companyLinks_exists As Boolean = False
                                    Dim exists As String = String.Empty

                                    For Each m As MailConcern In lstMailConcerns
                                        If m.CompanySID.Length > 0 Then
                                            companyLinks_exists = True
                                            If exists.Length = 0 Then Query += vbNewLine _
                                                & QueryStart & "(" _
                                                & IIf(.LINK_Model(cnt) = 0, "m", "s") & ".[" _
                                                & .LINK_FIRMID(cnt) _
                                                & "] IN ("
                                            Query += exists & "'" & m.CompanySID.Replace("'", "''") & "'"
                                            exists = ","
                                        End If
                                    Next

                                    If companyLinks_exists Then
                                        Query += "))"
                                    End If

                                    ' Closes the outer parenthesis opened by the person part,
                                    ' whether or not a company part followed.
                                    If personLinks_exists Then
                                        Query += ")"
                                    End If
                                End If

                                ' Sort by identifier then first info column, written to both Query
                                ' and FullQuery so that both result sets have the same order.
                                If .LINK_Identifier(cnt).Length > 0 Then
                                    Query = Query & vbNewLine _
                                        & "ORDER BY m.[" & .LINK_Identifier(cnt) & "]"
                                    FullQuery = FullQuery & vbNewLine _
                                        & "ORDER BY m.[" & .LINK_Identifier(cnt) & "]"
                                    HadOrdered = True
                                End If
                                If .LINK_Info1(cnt).Length > 0 Then
                                    If HadOrdered Then
                                        Query = Query & vbNewLine _
                                            & "       , m.[" & .LINK_Info1(cnt) & "]"
                                        FullQuery = FullQuery & vbNewLine _
                                            & "       , m.[" & .LINK_Info1(cnt) & "]"
                                    Else
                                        Query = Query & vbNewLine _
                                            & "ORDER BY m.[" & .LINK_Info1(cnt) & "]"
                                        FullQuery = FullQuery & vbNewLine _
                                            & "ORDER BY m.[" & .LINK_Info1(cnt) & "]"
                                    End If
                                End If
                            End If
                        End With
                        Exit For
                    End If
                Next
        End Select

        ' An empty Query means no branch produced a query.
        If Query.Length > 0 Then
            Dim sf As New frmSelectcRMRecord
            ' The full SQL text is logged at DEBUG2 level together with the class, method and
            ' managed thread ID.
            modStandard.objLogger.Write("Assignment query = " & Query, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG2, CStr(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name), CStr(System.Reflection.MethodBase.GetCurrentMethod().Name), CStr(System.Threading.Thread.CurrentThread.ManagedThreadId))
            With sf
                .MultiSelect = MultiSelect
                .CompleteColName = CompleteColName
                ' LoadData receives the caption, the filtered and the full query, the SID column
                ' names and the prompt message. Whether it found data and which dialog result it
                ' left are checked right after.
                .LoadData(GetID, Query, FullQuery, RecordSIDs, Message, False)

                ' Without data, the dialog is not shown and a message names the searched range
                ' instead.
                If .DataFound Then
                    Select Case .DialogResult
                        ' A form that already reports OK after LoadData is not shown. Its current
                        ' selection is taken directly.
                        Case DialogResult.OK
                            ' Here both SelectedRecord and a non-empty SelectedRecords are
                            ' required, and all entries of SelectedRecords are processed
                            ' regardless of MultiSelect.
                            If .SelectedRecord IsNot Nothing AndAlso .SelectedRecords IsNot Nothing AndAlso .SelectedRecords.Count > 0 Then
                                For Each row As UltraGridRow In .SelectedRecords
                                    ' Display text is first identifier plus a space and the second
                                    ' identifier, trimmed. With an empty second value, "X "
                                    ' becomes "X"; with no second column configured, the second
                                    ' cell is not read.
                                    Dim SelRecSID As String = row.Cells(list_SID).Value.ToString
                                    Dim SelRecID As String = row.Cells(list_IDFirst).Value.ToString
                                    If list_IDSecond.Length > 0 Then
                                        SelRecID = SelRecID & " " & row.Cells(list_IDSecond).Value.ToString
                                        SelRecID = SelRecID.Trim
                                    End If
                                    Select Case GetID
                                        Case GetCultureString("000053") ' Ansprechpartner
                                            ' Persons get the salutation in front and are trimmed
                                            ' again, so an empty salutation leaves no leading
                                            ' space.
                                            SelRecID = row.Cells(prefix_IdentifierColumn).Value.ToString & " " & SelRecID
                                            SelRecID = SelRecID.Trim
                                            ' The new contact row holds SID, table, caption and
                                            ' display text. The MailConcern holds the person and
                                            ' company SIDs, name and mail address, so later person
                                            ' and company searches leave this record out.
                                            cRMContactsDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                            Dim SelRecEMail As String = row.Cells(list_Mail).Value.ToString
                                            Dim SelRecCompSID As String = row.Cells(list_CompanySID).Value.ToString
                                            lstMailConcerns.Add(New MailConcern("", SelRecSID, SelRecCompSID, SelRecID, SelRecEMail, False, True))
                                        Case GetCultureString("000054") ' Firmen
                                            cRMContactsDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                            Dim SelRecEMail As String = row.Cells(list_Mail).Value.ToString
                                            ' A company concern has an empty person SID, so it
                                            ' affects only company exclusion and the company part
                                            ' of link filters.
                                            lstMailConcerns.Add(New MailConcern("", "", SelRecSID, SelRecID, SelRecEMail, False, True))
                                        Case Else
                                            ' cRMLinksDataSource keeps at most one link per table.
                                            ' An existing row for this table is overwritten,
                                            ' otherwise a new one is added.
                                            Dim SelectedUltraDataRow As UltraDataRow = Nothing
                                            If cRMLinksDataSource.Rows.Count > 0 Then
                                                For i As Integer = 0 To cRMLinksDataSource.Rows.Count - 1
                                                    If cRMLinksDataSource.Rows(i).GetCellValue("Table").ToString = list_Table Then
                                                        SelectedUltraDataRow = cRMLinksDataSource.Rows(i)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            ' If LinkDataSource already has a row for this table,
                                            ' the user is asked first. The answer, converted to
                                            ' Boolean, decides whether the new link is added;
                                            ' without such a row it is added without asking.
                                            If SelectedUltraDataRow Is Nothing Then
                                                ' Es ist noch kein Link dieses Types in der Assignmentliste enthalten, also hinzufügen
                                                Dim add As Boolean = True
                                                For i As Integer = 0 To LinkDataSource.Rows.Count - 1
                                                    If LinkDataSource.Rows(i).GetCellValue("Table").ToString = list_Table Then
                                                        add = CBool(MyMsgBox(GetCultureString("000061").Replace("@searchrange", GetID), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, GetCultureString("000062")))
                                                        Exit For
                                                    End If
                                                Next
                                                If add Then
                                                    cRMLinksDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                                End If
                                            Else
                                                ' Der Link ist schon in der Assignmentliste enthalten, also ändern den RecordSID
                                                SelectedUltraDataRow.SetCellValue("SID", SelRecSID)
                                                ' SID and Info are replaced in place, while Table
                                                ' and caption of the existing row stay as they were.
                                                SelectedUltraDataRow.SetCellValue("Info", SelRecID)
                                            End If
                                    End Select
                                Next
                            End If
                        ' If LoadData left no result, the form is shown through the forms manager.
                        ' The selection is read only when that call returns OK.
                        Case DialogResult.None
                            If objFormsManager.ShowForm(sf, True) = DialogResult.OK Then
                                ' Persons and companies use the multi-row selection; each row is
                                ' handled exactly as in the OK branch above.
                                If MultiSelect AndAlso .SelectedRecords IsNot Nothing AndAlso .SelectedRecords.Count > 0 Then
                                    For Each row As UltraGridRow In .SelectedRecords
                                        Dim SelRecSID As String = row.Cells(list_SID).Value.ToString
                                        Dim SelRecID As String = row.Cells(list_IDFirst).Value.ToString
                                        If list_IDSecond.Length > 0 Then
                                            SelRecID = SelRecID & " " & row.Cells(list_IDSecond).Value.ToString
                                            SelRecID = SelRecID.Trim
                                        End If
                                        Select Case GetID
                                            Case GetCultureString("000053") ' Ansprechpartner
                                                SelRecID = row.Cells(prefix_IdentifierColumn).Value.ToString & " " & SelRecID
                                                SelRecID = SelRecID.Trim
                                                cRMContactsDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                                Dim SelRecEMail As String = row.Cells(list_Mail).Value.ToString
                                                Dim SelRecCompSID As String = row.Cells(list_CompanySID).Value.ToString
                                                lstMailConcerns.Add(New MailConcern("", SelRecSID, SelRecCompSID, SelRecID, SelRecEMail, False, True))
                                            Case GetCultureString("000054") ' Firmen
                                                cRMContactsDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                                Dim SelRecEMail As String = row.Cells(list_Mail).Value.ToString
                                                lstMailConcerns.Add(New MailConcern("", "", SelRecSID, SelRecID, SelRecEMail, False, True))
                                            Case Else
                                                Dim SelectedUltraDataRow As UltraDataRow = Nothing
                                                If cRMLinksDataSource.Rows.Count > 0 Then
                                                    For i As Integer = 0 To cRMLinksDataSource.Rows.Count - 1
                                                        If cRMLinksDataSource.Rows(i).GetCellValue("Table").ToString = list_Table Then
                                                            SelectedUltraDataRow = cRMLinksDataSource.Rows(i)
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                                If SelectedUltraDataRow Is Nothing Then
                                                    ' Es ist noch kein Link dieses Types in der Assignmentliste enthalten, also hinzufügen
                                                    Dim add As Boolean = True
                                                    For i As Integer = 0 To LinkDataSource.Rows.Count - 1
                                                        If LinkDataSource.Rows(i).GetCellValue("Table").ToString = list_Table Then
                                                            add = CBool(MyMsgBox(GetCultureString("000061").Replace("@searchrange", GetID), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, GetCultureString("000062")))
                                                            Exit For
                                                        End If
                                                    Next
                                                    If add Then
                                                        cRMLinksDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                                    End If
                                                Else
                                                    ' Der Link ist schon in der Assignmentliste enthalten, also ändern den RecordSID
                                                    SelectedUltraDataRow.SetCellValue("SID", SelRecSID)
                                                    SelectedUltraDataRow.SetCellValue("Info", SelRecID)
                                                End If
                                        End Select
                                    Next
                                ElseIf MultiSelect = False AndAlso .SelectedRecord IsNot Nothing Then
                                    ' Links are single-select, so only SelectedRecord is read,
                                    ' with the same display text and link-row handling as above.
                                    Dim row As UltraGridRow = .SelectedRecord
                                    Dim SelRecSID As String = row.Cells(list_SID).Value.ToString
                                    Dim SelRecID As String = row.Cells(list_IDFirst).Value.ToString
                                    If list_IDSecond.Length > 0 Then
                                        SelRecID = SelRecID & " " & row.Cells(list_IDSecond).Value.ToString
                                        SelRecID = SelRecID.Trim
                                    End If
                                    Select Case GetID
                                        Case GetCultureString("000053") ' Ansprechpartner
                                            SelRecID = row.Cells(prefix_IdentifierColumn).Value.ToString & " " & SelRecID
                                            SelRecID = SelRecID.Trim
                                            cRMContactsDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                            Dim SelRecEMail As String = row.Cells(list_Mail).Value.ToString
                                            Dim SelRecCompSID As String = row.Cells(list_CompanySID).Value.ToString
                                            lstMailConcerns.Add(New MailConcern("", SelRecSID, SelRecCompSID, SelRecID, SelRecEMail, False, True))
                                        Case GetCultureString("000054") ' Firmen
                                            cRMContactsDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                            Dim SelRecEMail As String = row.Cells(list_Mail).Value.ToString
                                            lstMailConcerns.Add(New MailConcern("", "", SelRecSID, SelRecID, SelRecEMail, False, True))
                                        Case Else
                                            Dim SelectedUltraDataRow As UltraDataRow = Nothing
                                            If cRMLinksDataSource.Rows.Count > 0 Then
                                                For i As Integer = 0 To cRMLinksDataSource.Rows.Count - 1
                                                    If cRMLinksDataSource.Rows(i).GetCellValue("Table").ToString = list_Table Then
                                                        SelectedUltraDataRow = cRMLinksDataSource.Rows(i)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            If SelectedUltraDataRow Is Nothing Then
                                                ' Es ist noch kein Link dieses Types in der Assignmentliste enthalten, also hinzufügen
                                                Dim add As Boolean = True
                                                For i As Integer = 0 To LinkDataSource.Rows.Count - 1
                                                    If LinkDataSource.Rows(i).GetCellValue("Table").ToString = list_Table Then
                                                        add = CBool(MyMsgBox(GetCultureString("000061").Replace("@searchrange", GetID), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, GetCultureString("000062")))
                                                        Exit For
                                                    End If
                                                Next
                                                If add Then
                                                    cRMLinksDataSource.Rows.Add(SelRecSID, list_Table, GetID, SelRecID)
                                                End If
                                            Else
                                                ' Der Link ist schon in der Assignmentliste enthalten, also ändern den RecordSID
                                                SelectedUltraDataRow.SetCellValue("SID", SelRecSID)
                                                SelectedUltraDataRow.SetCellValue("Info", SelRecID)
                                            End If
                                    End Select
                                End If
                            End If
                        Case Else
                            ' IsCancelled
                    End Select
                Else
                    ' @searchrange in the message is replaced by the caption that was clicked.
                    MyMsgBox(GetCultureString("000583").Replace("@searchrange", GetID), MsgBoxStyle.Information, GetCultureString("000070"))
                End If
                ' The form is closed on every path inside this block, including cancel and no
                ' data.
                .Close()
            End With
        End If

        ' Reached on every path through the method, including when no query was built.
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
End Class
