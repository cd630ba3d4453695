Imports System.Windows.Forms

Partial Public Class ADXOlForm_MailAssignment
	Inherits AddinExpress.OL.ADXOlForm

	''' <summary>
	''' Builds one SQL statement that finds the link records named in a mail subject for the given
	''' mail addresses, and supports the link, contact and category grids. GetLinkQuery calls
	''' GetLinkNames once per configured link slot to pull an identifier out of the subject, and
	''' adds a person block and a company block for each slot that yields one. The grid handlers let
	''' users edit only the Check column, open the chosen record in cRM on Enter or double-click,
	''' and mark unchecked rows while bolMultiSelection is set. The cRM grids are read-only, and
	''' their rows are removed only through the confirmed Delete path.
	''' </summary>
	Private Function GetLinkQuery(ByVal MailAddresses As String, ByVal Subject As String) As String
		Dim strQuery As String = String.Empty
		Dim objSet As clsSettings = objConnector.Settings

		' Each of the ten slots is skipped unless both KOMM_SID_Link and LINK_Main_ID are set and
		' the subject gives an identifier. For example, if only slots 2 and 5 qualify, the result
		' is two blocks joined by UNION, each made of a person SELECT and a company SELECT.
		For intLink As Integer = 1 To 10
			If objSet.KOMM_SID_Link(intLink).Trim.Length > 0 AndAlso objSet.LINK_Main_ID(intLink).Trim.Length > 0 Then
				Dim strLinkIds As String = GetLinkNames(objSet.LINK_Pattern(intLink), Subject)

				If strLinkIds.Length > 0 Then
					' The separator goes only between slot blocks, so an empty result stays empty
					' when no slot qualifies. UNION also removes rows that are duplicated across
					' blocks.
					If strQuery.Length > 0 Then strQuery &= vbNewLine & "UNION" & vbNewLine

					' In model 0, people and companies join the main link table directly through
					' LINK_PERSID and LINK_FIRMID, and the sub columns are NULL. MailAddresses and
					' strLinkIds are placed inside IN (...) as they stand, so each must already be
					' a comma-separated list of quoted literals. The WHERE test on the lm
					' identifier drops rows where the LEFT JOIN found no link.
					If objSet.LINK_Model(intLink) = 0 Then
						strQuery += "SELECT p.[" & objSet.PERS_SID & "] AS [SID]" & vbNewLine &
								"     , '" & objSet.Table_PERSONEN & "' AS [TABLE]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Main_ID(intLink) & "] AS [SID_MAIN]" & vbNewLine &
								"	  , '" & objSet.LINK_Main_Table(intLink) & "' AS [TABLE_MAIN]" & vbNewLine &
								"	  , NULL AS [SID_SUB]" & vbNewLine &
								"	  , NULL AS [TABLE_SUB]" & vbNewLine &
								"     , '" & objSet.LINK_Name_Singular(intLink) & "' AS [LINKNAME]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Identifier(intLink) & "] AS [LINKIDENTIFIER]" & vbNewLine &
								"     , " & IIf(objSet.LINK_Info1(intLink).Length > 0, "lm.[" & objSet.LINK_Info1(intLink) & "]", "NULL") & " AS [LINKINFO]" & vbNewLine &
								"     , " & intLink.ToString & " AS [LINKINDEX]" & vbNewLine &
								"  FROM [dbo].[" & objSet.Table_PERSONEN & "] p" & vbNewLine &
								"    LEFT JOIN [dbo].[" & objSet.LINK_Main_Table(intLink) & "] lm ON lm.[" & objSet.LINK_PERSID(intLink) & "] = p.[" & objSet.PERS_SID & "]" & vbNewLine &
								" WHERE (LOWER(IsNULL(p.[" & objSet.PERS_Mail & "], '@@@@')) IN (" & MailAddresses.ToLower & "))" & vbNewLine &
								"   AND (lm.[" & objSet.LINK_Identifier(intLink) & "] IN (" & strLinkIds & "))" & vbNewLine &
								"UNION" & vbNewLine &
								"SELECT a.[" & objSet.FIRM_SID & "] AS [SID]" & vbNewLine &
								"	  , '" & objSet.Table_FIRMEN & "' AS [TABLE]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Main_ID(intLink) & "] AS [SID_MAIN]" & vbNewLine &
								"	  , '" & objSet.LINK_Main_Table(intLink) & "' AS [TABLE_MAIN]" & vbNewLine &
								"	  , NULL AS [SID_SUB]" & vbNewLine &
								"	  , NULL AS [TABLE_SUB]" & vbNewLine &
								"     , '" & objSet.LINK_Name_Singular(intLink) & "' AS [LINKNAME]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Identifier(intLink) & "] AS [LINKIDENTIFIER]" & vbNewLine &
								"     , " & IIf(objSet.LINK_Info1(intLink).Length > 0, "lm.[" & objSet.LINK_Info1(intLink) & "]", "NULL") & " AS [LINKINFO]" & vbNewLine &
								"     , " & intLink.ToString & " AS [LINKINDEX]" & vbNewLine &
								"  FROM [dbo].[" & objSet.Table_FIRMEN & "] a" & vbNewLine &
								"    LEFT JOIN [dbo].[" & objSet.LINK_Main_Table(intLink) & "] lm ON lm.[" & objSet.LINK_FIRMID(intLink) & "] = a.[" & objSet.FIRM_SID & "]" & vbNewLine &
								" WHERE (LOWER(IsNULL(a.[" & objSet.FIRM_Mail & "], '@@@@')) IN (" & MailAddresses.ToLower & "))" & vbNewLine &
								"   AND (lm.[" & objSet.LINK_Identifier(intLink) & "] IN (" & strLinkIds & "))"
					Else
						' In any other model, the join runs through the sub table and then to the
						' main table via LINK_Sub_MAINID, and SID_SUB and TABLE_SUB carry the sub
						' record. The grids use these to open the sub record first.
						strQuery += "SELECT p.[" & objSet.PERS_SID & "] AS [SID]" & vbNewLine &
								"     , '" & objSet.Table_PERSONEN & "' AS [TABLE]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Main_ID(intLink) & "] AS [SID_MAIN]" & vbNewLine &
								"	  , '" & objSet.LINK_Main_Table(intLink) & "' AS [TABLE_MAIN]" & vbNewLine &
								"	  , ls.[" & objSet.LINK_Sub_ID(intLink) & "] AS [SID_SUB]" & vbNewLine &
								"	  , '" & objSet.LINK_Sub_Table(intLink) & "' AS [TABLE_SUB]" & vbNewLine &
								"     , '" & objSet.LINK_Name_Singular(intLink) & "' AS [LINKNAME]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Identifier(intLink) & "] AS [LINKIDENTIFIER]" & vbNewLine &
								"     , " & IIf(objSet.LINK_Info1(intLink).Length > 0, "lm.[" & objSet.LINK_Info1(intLink) & "]", "NULL") & " AS [LINKINFO]" & vbNewLine &
								"     , " & intLink.ToString & " AS [LINKINDEX]" & vbNewLine &
								"  FROM [dbo].[" & objSet.Table_PERSONEN & "] p" & vbNewLine &
								"    LEFT JOIN [dbo].[" & objSet.LINK_Sub_Table(intLink) & "] ls ON ls.[" & objSet.LINK_PERSID(intLink) & "] = p.[" & objSet.PERS_SID & "]" & vbNewLine &
								"	LEFT JOIN [dbo].[" & objSet.LINK_Main_Table(intLink) & "] lm ON lm.[" & objSet.LINK_Main_ID(intLink) & "] = ls.[" & objSet.LINK_Sub_MAINID(intLink) & "]" & vbNewLine &
								" WHERE (LOWER(IsNULL(p.[" & objSet.PERS_Mail & "], '@@@@')) IN (" & MailAddresses.ToLower & "))" & vbNewLine &
								"   AND (lm.[" & objSet.LINK_Identifier(intLink) & "] IN (" & strLinkIds & "))" & vbNewLine &
								"UNION" & vbNewLine &
								"SELECT a.[" & objSet.FIRM_SID & "] AS [SID]" & vbNewLine &
								"     , '" & objSet.Table_FIRMEN & "' AS [TABLE]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Main_ID(intLink) & "] AS [SID_MAIN]" & vbNewLine &
								"	  , '" & objSet.LINK_Main_Table(intLink) & "' AS [TABLE_MAIN]" & vbNewLine &
								"	  , ls.[" & objSet.LINK_Sub_ID(intLink) & "] AS [SID_SUB]" & vbNewLine &
								"	  , '" & objSet.LINK_Sub_Table(intLink) & "' AS [TABLE_SUB]" & vbNewLine &
								"     , '" & objSet.LINK_Name_Singular(intLink) & "' AS [LINKNAME]" & vbNewLine &
								"     , lm.[" & objSet.LINK_Identifier(intLink) & "] AS [LINKIDENTIFIER]" & vbNewLine &
								"     , " & IIf(objSet.LINK_Info1(intLink).Length > 0, "lm.[" & objSet.LINK_Info1(intLink) & "]", "NULL") & " AS [LINKINFO]" & vbNewLine &
								"     , " & intLink.ToString & " AS [LINKINDEX]" & vbNewLine &
								"  FROM [dbo].[" & objSet.Table_FIRMEN & "] a" & vbNewLine &
								"    LEFT JOIN [dbo].[" & objSet.LINK_Sub_Table(intLink) & "] ls ON ls.[" & objSet.LINK_FIRMID(intLink) & "] = a.[" & objSet.FIRM_SID & "]" & vbNewLine &
								"	LEFT JOIN [dbo].[" & objSet.LINK_Main_Table(intLink) & "] lm ON lm.[" & objSet.LINK_Main_ID(intLink) & "] = ls.[" & objSet.LINK_Sub_MAINID(intLink) & "]" & vbNewLine &
								" WHERE (LOWER(IsNULL(a.[" & objSet.FIRM_Mail & "], '@@@@')) IN (" & MailAddresses.ToLower & "))" & vbNewLine &
								"   AND (lm.[" & objSet.LINK_Identifier(intLink) & "] IN (" & strLinkIds & "))"
					End If
				End If
			End If
		Next
		objSet = Nothing

		Return strQuery
	End Function

	''' <summary>
	''' Returns at most one quoted SQL literal, taken from capture group 1 of the first match that
	''' has a non-empty group 1. Subjects of two characters or fewer give an empty string. For
	''' example, a group value of O'Neil becomes 'O''Neil', because single quotes are doubled for
	''' SQL.
	''' </summary>
	Private Function GetLinkNames(ByVal Pattern As String, ByVal Subject As String) As String
		GetLinkNames = String.Empty

		If Subject.Length > 2 Then
			Dim objRegEx As New System.Text.RegularExpressions.Regex(Pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)

			Try
				For Each objMatch As System.Text.RegularExpressions.Match In objRegEx.Matches(Subject)
					If objMatch.Success AndAlso objMatch.Groups(1).Value.Length > 0 Then
						GetLinkNames &= "," & "'" & objMatch.Groups(1).Value.Replace("'", "''") & "'"
						Exit For
					End If
				Next
			Catch ex As Exception
				objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
			Finally
				' The leading comma is stripped in Finally, so the return value is well-formed
				' even after a logged exception.
				If GetLinkNames.Length > 0 Then GetLinkNames = GetLinkNames.Substring(1)
			End Try
		End If
	End Function

    ''' <summary>
    ''' Only the Check column can enter edit mode. When there is no active cell, nothing is
    ''' cancelled.
    ''' </summary>
    Private Sub grdLinks_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles grdLinks.BeforeEnterEditMode
        If grdLinks.ActiveCell IsNot Nothing Then e.Cancel = (grdLinks.ActiveCell.Column.Key <> "Check")
    End Sub

    ''' <summary>
    ''' The same rule as for grdLinks, shared by the contacts and categories grids through sender.
    ''' </summary>
    Private Sub grdContacts_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles grdContacts.BeforeEnterEditMode, grdCategories.BeforeEnterEditMode
        Dim grd As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
        If grd.ActiveCell IsNot Nothing Then e.Cancel = (grd.ActiveCell.Column.Key <> "Check")
    End Sub

	''' <summary>
	''' Enter works like a double-click. A row with a non-empty SubSID opens its sub record;
	''' otherwise the main table and SID are opened.
	''' </summary>
	Private Sub grdLinks_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles grdLinks.KeyPress
		Select Case e.KeyChar
			Case Chr(13)
				If grdLinks.ActiveRow IsNot Nothing Then
					If grdLinks.ActiveRow.Cells("SubSID").Value.ToString.Trim.Length > 0 Then
						ShowcRMEntry(grdLinks.ActiveRow.Cells("SubTable").Value, grdLinks.ActiveRow.Cells("SubSID").Value)
					Else
						ShowcRMEntry(grdLinks.ActiveRow.Cells("Table").Value, grdLinks.ActiveRow.Cells("SID").Value)
					End If
				End If
		End Select
	End Sub

	''' <summary>
	''' ShowcRMEntry resolves the table name to a key field and view, and logs instead of opening
	''' when any of them is empty.
	''' </summary>
	Private Sub grdLinks_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdLinks.DoubleClick
		If grdLinks.ActiveRow IsNot Nothing Then
			If grdLinks.ActiveRow.Cells("SubSID").Value.ToString.Trim.Length > 0 Then
				ShowcRMEntry(grdLinks.ActiveRow.Cells("SubTable").Value, grdLinks.ActiveRow.Cells("SubSID").Value)
			Else
				ShowcRMEntry(grdLinks.ActiveRow.Cells("Table").Value, grdLinks.ActiveRow.Cells("SID").Value)
			End If
		End If
	End Sub

	''' <summary>
	''' Shared by three grids. With multi-selection on, a row whose Check value is null is painted
	''' LightSalmon. No other branch sets the colour, so rows with a value keep the grid's
	''' appearance.
	''' </summary>
	Private Sub grdLinks_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles grdLinks.InitializeRow, grdContacts.InitializeRow, grdCategories.InitializeRow
		If bolMultiSelection Then
			If IsNullOrNothing(e.Row.Cells("Check").Value, True) = True Then
                e.Row.Appearance.BackColor = System.Drawing.Color.LightSalmon
            End If
		End If
	End Sub

#Region "cRM Links"
    ''' <summary>
    ''' Editing is always cancelled here, so these grids change only through row deletion.
    ''' </summary>
    Private Sub grdcRMLinks_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles grdcRMLinks.BeforeEnterEditMode, grdcRMContacts.BeforeEnterEditMode
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Delete goes through RemovecRMLink, which asks for confirmation before removing the active
    ''' row.
    ''' </summary>
    Private Sub grdcRMLinks_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdcRMLinks.KeyUp
        If e.KeyCode = Keys.Delete Then RemovecRMLink()
    End Sub

    Private Sub grdcRMContacts_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdcRMContacts.KeyUp
        If e.KeyCode = Keys.Delete Then RemovecRMContact()
    End Sub

#End Region
End Class
