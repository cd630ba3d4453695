' Part of the options dialog that reads the view names from a cRM project XML file and picks
' default views by matching candidate names against that list. It also enables or disables the
' database connection-test buttons and loads table and SQL user lists for the network and local
' databases. It can build and create a SQL view that unions the mail-address columns of up to
' three tables, then records that view in the property grid. The context-menu handlers insert path
' placeholders into whichever text box opened the menu. Several members share state: the view
' value list vlcRMViews, the table value list vlDbTables, objDb_Config, objConnector.Settings and
' the text box txtCurrentCtl.
Option Explicit On

Imports Infragistics.Win.UltraWinGrid
Imports System.Xml
Imports System.Environment
Imports System.Net.NetworkInformation
Imports Infragistics.Win.UltraWinEditors

Imports Outlook_cRMConnector.clsConnector

Partial Public Class frmOptions
	Inherits System.Windows.Forms.Form

#Region "Fields"

#End Region

#Region "Special procedures (uses a field or property)"
	''' <summary>
	''' Fills vlcRMViews from the project file named in the "Net" or "Local" path box. Any other
	''' Section value leaves the path empty, so nothing happens. The file is loaded as XML. The
	''' search takes the first "profile" element, goes to its first child, and finds the first
	''' "list" child named "Views". Under it, every "list" named "View" contributes the text of each
	''' child whose name attribute is "Name".
	''' </summary>
	Private Sub GetcRMProjectViews(ByVal Section As String)
		Dim cRMProjFile As String = String.Empty

		Select Case Section
			Case "Net"
				cRMProjFile = Me.txtProjectPath_Net.Text.Trim
			Case "Local"
				cRMProjFile = Me.txtProjectPath_Local.Text.Trim
		End Select

		If cRMProjFile.Length > 0 Then
			If My.Computer.FileSystem.FileExists(cRMProjFile) Then
				' The list is cleared only once the file is known to exist. An empty path or a
				' missing file keeps the previous entries.
				vlcRMViews.ValueListItems.Clear()

				Dim xDoc_Prjs As New XmlDocument
				Dim ctlProfile As XmlNode = Nothing
				Dim ctlrMViews As XmlNodeList = Nothing

				xDoc_Prjs.Load(cRMProjFile)
				ctlrMViews = xDoc_Prjs.GetElementsByTagName("profile")
				If ctlrMViews.Count > 0 Then
					' Only the first profile element and only its first child node are searched. A
					' "Views" list placed anywhere else is not found, and ctlProfile then stays
					' Nothing.
					Dim myChildNodes As XmlNodeList = ctlrMViews(0).ChildNodes(0).ChildNodes

					For Each aNode As XmlNode In myChildNodes
						If aNode.Name = "list" Then
							If aNode.Attributes("name").Value = "Views" Then
								ctlProfile = aNode
								Exit For
							End If
						End If
					Next
				End If

				If Not ctlProfile Is Nothing Then
					Dim myProfileChildes As XmlNodeList = ctlProfile.ChildNodes
					For Each aNode As XmlNode In myProfileChildes
						If aNode.Name = "list" Then
							If aNode.Attributes("name").Value = "View" Then
								' A View list with several "Name" children adds several entries,
								' and duplicate names across views are added again.
								For Each nodeElement As XmlNode In aNode.ChildNodes()
									If nodeElement.Attributes("name").Value = "Name" Then
										vlcRMViews.ValueListItems.Add(nodeElement.InnerText.ToString)
									End If
								Next
							End If
						End If
					Next
				End If
				' Sorting changes only the display order. SetcRMView and GetcRMLinkViewName pick
				' by the order of their own candidate lists, not by the order of this list.
				vlcRMViews.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending

			End If
		End If
	End Sub
	''' <summary>
	''' Enables the network connection-test button when all of these hold: the allowed modes are not
	''' LocalOnly, a network is available, server and database are non-empty, an authentication
	''' option is chosen, and with SQL authentication a user name is given. Example: Windows
	''' authentication with an empty user combo still enables the button.
	''' </summary>
	Private Function CheckDb_Net() As Boolean

		Dim Server As String = GetComboValue(cmbServer_Net)
		Dim Datenbank As String = GetComboValue(cmbDatabase_Net)
		Dim SQLAuth_User As String = GetComboValue(cmbSQLUser_Net)

		btnConnTest_Net.Enabled = (objConnector.Settings.AllowedModes <> ConnectorModes.LocalOnly AndAlso
																NetworkInterface.GetIsNetworkAvailable AndAlso
																Server.Length > 0 AndAlso Datenbank.Length > 0 AndAlso
																(rbAuth_Win_Net.Checked Or rbAuth_SQL_Net.Checked) AndAlso
																CBool(IIf(rbAuth_SQL_Net.Checked, SQLAuth_User.Length > 0, True)))
		' The model connection and table list are loaded only while vlDbTables is empty, so once
		' the tables are filled, later checks do not reconnect. In every other case, user and
		' password are restored from the stored network settings.
		If btnConnTest_Net.Enabled = True AndAlso vlDbTables.ValueListItems.Count = 0 Then
			SetModelConnection("Net")

			' A connection object that is still Nothing after SetModelConnection skips filling
			' both lists.
			If objDb_Config IsNot Nothing Then
				Fill_TableList()

				' The SQL user list is filled only when a network database name is already stored
				' in the settings.
				If objConnector.Settings.SQL_NetDb.Length > 0 Then Fill_SQLUserList(cmbDatabase_Net)
			End If
		Else
			cmbSQLUser_Net.Text = objConnector.Settings.SQL_NetUser
			txtSQLPassword_Net.Text = objConnector.Settings.SQL_NetPW
		End If

	End Function
	''' <summary>
	''' Same logic as CheckDb_Net for the local database, but without the allowed-mode and
	''' network-availability conditions.
	''' </summary>
	Private Sub CheckDb_Local()
		Dim Server As String = GetComboValue(cmbServer_Local)
		Dim Datenbank As String = GetComboValue(cmbDatabase_Local)
		Dim SQLAuth_User As String = GetComboValue(cmbSQLUser_Local)

		btnConnTest_Local.Enabled = (Server.Length > 0 AndAlso Datenbank.Length > 0 AndAlso
																(rbAuth_Win_Local.Checked Or rbAuth_SQL_Local.Checked) AndAlso
																CBool(IIf(rbAuth_SQL_Local.Checked, SQLAuth_User.Length > 0, True)))
		If btnConnTest_Local.Enabled = True AndAlso vlDbTables.ValueListItems.Count = 0 Then
			SetModelConnection("Local")
			If objDb_Config IsNot Nothing Then
				Fill_TableList()

				If objConnector.Settings.SQL_LocalDb.Length > 0 Then Fill_SQLUserList(cmbDatabase_Local)
			End If
		Else
			cmbSQLUser_Local.Text = objConnector.Settings.SQL_LocalUser
			txtSQLPassword_Local.Text = objConnector.Settings.SQL_LocalPW
		End If
	End Sub
	''' <summary>
	''' True when a dump mode equals ModeDumpDatabase. Only the mode that applies to AllowedModes is
	''' checked. Any value other than NetworkOnly or LocalOnly checks both, so with both modes
	''' allowed, Net = folder and Local = database gives True.
	''' </summary>
	Private Function IsBLOBUsed() As Boolean
		Dim retVal As Boolean = False

		With objConnector.Settings
			Select Case .AllowedModes
				Case ConnectorModes.NetworkOnly
					retVal = (.DumpMode_Net = clsSettings.ModeDumpDatabase)
				Case ConnectorModes.LocalOnly
					retVal = (.DumpMode_Local = clsSettings.ModeDumpDatabase)
				Case Else
					retVal = (.DumpMode_Net = clsSettings.ModeDumpDatabase OrElse
										.DumpMode_Local = clsSettings.ModeDumpDatabase)
			End Select
		End With

		Return retVal
	End Function
	''' <summary>
	''' Same selection as IsBLOBUsed, tested against ModeDumpFolder instead.
	''' </summary>
	Private Function IsFileDumpUsed() As Boolean
		Dim retVal As Boolean = False

		With objConnector.Settings
			Select Case .AllowedModes
				Case ConnectorModes.NetworkOnly
					retVal = (.DumpMode_Net = clsSettings.ModeDumpFolder)
				Case ConnectorModes.LocalOnly
					retVal = (.DumpMode_Local = clsSettings.ModeDumpFolder)
				Case Else
					retVal = (.DumpMode_Net = clsSettings.ModeDumpFolder OrElse
										.DumpMode_Local = clsSettings.ModeDumpFolder)
			End Select
		End With

		Return retVal
	End Function
	''' <summary>
	''' Returns the selected item's text when an item is selected, otherwise whatever was typed, so
	''' free text that is not in the item list is also returned.
	''' </summary>
	Private Function GetComboValue(ByRef combo As ComboBox) As String
		If combo.SelectedIndex >= 0 Then
			Return combo.SelectedItem.ToString
		Else
			Return combo.Text
		End If

	End Function
	''' <summary>
	''' Compares NewValue with the same value GetComboValue would return, and changes nothing when
	''' they are equal. A value found in Items is selected by index. Any other value is written into
	''' Text as free text.
	''' </summary>
	Private Sub SetComboValue(ByRef combo As ComboBox, ByVal NewValue As String)
		Dim bNewValue As Boolean = False

		If combo.SelectedIndex >= 0 Then
			bNewValue = (NewValue <> combo.SelectedItem.ToString)
		Else
			bNewValue = (NewValue <> combo.Text)
		End If

		If bNewValue Then
			With combo
				If .Items.Contains(NewValue) Then
					.SelectedIndex = .Items.IndexOf(NewValue)
				Else
					.Text = NewValue
				End If
			End With
		End If
	End Sub
	''' <summary>
	''' After a yes/no confirmation, builds "CREATE VIEW [dbo].[MAILADRESSEN]" from the company,
	''' person and employee tables in that order. Each mail field the user selects becomes one
	''' SELECT branch, and the branches are joined by UNION. Cancelling any field dialog abandons
	''' the whole view, including branches already collected.
	''' </summary>
	Private Sub CreateMailView()
		If MyMsgBox(GetCultureString("000506"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal, GetCultureString("000507")) = DialogResult.Yes Then
			If objDb_Config IsNot Nothing Then
				Dim frm As New frmSelectField
				Dim delim As String = String.Empty
				Dim cmd_sql As String = "CREATE VIEW [dbo].[MAILADRESSEN] AS " & vbNewLine

				With frm
					Dim TableName As String = String.Empty
					Dim SIDName As String = String.Empty
					Dim vl As New Infragistics.Win.ValueList

					' Each pass refills the shared value list vl with the mail fields of one
					' table. A table with an empty name or no mail fields is skipped without
					' showing a dialog.
					For i As Integer = 1 To 3
						vl.ValueListItems.Clear()

						Select Case i
							Case 1
								TableName = objConnector.Settings.Table_FIRMEN
								SIDName = objConnector.Settings.FIRM_SID
							Case 2
								TableName = objConnector.Settings.Table_PERSONEN
								SIDName = objConnector.Settings.PERS_SID
							Case 3
								TableName = objConnector.Settings.Table_EMP
								SIDName = objConnector.Settings.EMP_SID
						End Select

						Fill_MailFieldList(TableName, vl)
						If TableName.Length > 0 AndAlso vl.ValueListItems.Count > 0 Then
							If .ShowFields(vl, GetCultureString("001036").Replace("@table", TableName)) = DialogResult.OK Then
								For Each aField As String In CType(frm, frmSelectField).SelectedFields
									cmd_sql &= delim
									' Example for company table FIRMEN, key FID and field MAIL:
									' SELECT 'FIRMEN' AS [TABELLE], CAST([FID] AS nvarchar(40)) AS
									' [SID], [MAIL] AS [EMAIL] FROM [dbo].[FIRMEN] WHERE
									' (ISNULL([MAIL], '') <> ''). The cast gives every branch the
									' same SID type so UNION can combine tables with different key
									' types, and UNION also drops duplicate rows.
									cmd_sql &= "SELECT '" & TableName & "' AS [TABELLE]" & vbNewLine &
														 "     , CAST([" & SIDName & "] AS nvarchar(40)) AS [SID]" & vbNewLine &
														 "     , [" & aField & "] AS [EMAIL]" & vbNewLine &
														 "  FROM [dbo].[" & TableName & "]" & vbNewLine &
														 " WHERE (ISNULL([" & aField & "], '') <> '')"

									' delim also serves as the flag that at least one branch was
									' appended. If no field is selected in any dialog, it stays
									' empty and no command is executed.
									delim = vbNewLine & "UNION" & vbNewLine
								Next
							Else
								' Clearing delim here is what discards the earlier branches,
								' because the command is run only when delim is non-empty.
								delim = ""
								Exit For
							End If
						End If
					Next
					' The selection form is closed after the loop, both when it completes and when
					' it is left through a cancel.
					.Close()
				End With

				If delim.Length > 0 Then
					' On success, the five mail-address properties are written to the property
					' grid. The change handler is then called for each key with the same value, in
					' the same order, and CreateMailView is marked True.
					If objDb_Config.Execute_Command(cmd_sql, Nothing) Then
						With objPropertyGrid
							.SetValue("MailAddressModel", 1)
							.SetValue("Table_MAILADDRESSES", "MAILADRESSEN")
							.SetValue("MAILADDRESSES_SrcTable", "TABELLE")
							.SetValue("MAILADDRESSES_SrcSID", "SID")
							.SetValue("MAILADDRESSES_Mail", "EMAIL")

							objPropertyGrid_ValueChanged("MailAddressModel", 1)
							objPropertyGrid_ValueChanged("Table_MAILADDRESSES", "MAILADRESSEN")
							objPropertyGrid_ValueChanged("MAILADDRESSES_SrcTable", "TABELLE")
							objPropertyGrid_ValueChanged("MAILADDRESSES_SrcSID", "SID")
							objPropertyGrid_ValueChanged("MAILADDRESSES_Mail", "EMAIL")

							.Item("CreateMailView") = True
						End With
					Else
						' On failure, only a log entry is written and the property grid is left
						' unchanged.
						objLogger.Write("Das Erzeugen der Sicht für multiple Mail-Adressen ist fehlgeschlagen")
					End If
				End If
			End If
		End If

	End Sub
	''' <summary>
	''' Linear search for the first item whose DataValue equals ID. Returns its display text, or an
	''' empty string when there is no match.
	''' </summary>
	Private Function GetValueListNameFromID(ByRef vl As Infragistics.Win.ValueList, ByVal ID As String) As String
		Dim retVal As String = String.Empty
		For Each it As Infragistics.Win.ValueListItem In vl.ValueListItems
			If it.DataValue = ID Then
				retVal = it.DisplayText
				Exit For
			End If
		Next
		Return retVal
	End Function
	''' <summary>
	''' Only the type name "Foto" can be supported. It requires the field to be a char, nchar,
	''' varchar or nvarchar column of length 50 or more. Example: nvarchar(255) gives True,
	''' nvarchar(40) gives False. Every other type name, an unknown field, or an exception caught
	''' here gives False, and the exception is logged.
	''' </summary>
	Private Function IsSupportedFieldType(ByVal TypeName As String, ByVal TableName As String, ByVal FieldName As String) As Boolean
		Dim bIsSupported As Boolean = False

		Dim fInfo As Dictionary(Of String, clsFieldInfo) = objDb_Config.ListFields_Dic(TableName)

		Select Case TypeName
			Case "Foto"
				Try
					If fInfo IsNot Nothing AndAlso fInfo.ContainsKey(FieldName) Then
						Select Case fInfo(FieldName).Type
							Case "char", "nchar", "varchar", "nvarchar"
								bIsSupported = (fInfo(FieldName).Length >= 50)
						End Select
					End If
				Catch ex As Exception
					objLogger.Write(ex, "Failed to detect the field type/size of " & TableName & "." & FieldName & ".", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
				End Try
		End Select

		Return bIsSupported

	End Function
	''' <summary>
	''' Remembers the text box that opened the menu, so every menu-item handler below inserts into
	''' that box.
	''' </summary>
	Private Sub ContextMenuStrip_PathVars_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip_PathVars.Opening
		txtCurrentCtl = CType(ContextMenuStrip_PathVars.SourceControl, TextBox)
	End Sub
	''' <summary>
	''' SelectedText replaces the current selection, or inserts at the caret when nothing is
	''' selected. Application placeholders use a localized name wrapped in percent signs.
	''' </summary>
	Private Sub BenutzernameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BenutzernameToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001046") & "%"
	End Sub
	Private Sub BenutzerIDToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BenutzerIDToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001045") & "%"
	End Sub
	Private Sub WindowsBenutzernameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WindowsBenutzernameToolStripMenuItem.Click
		' Windows environment-variable placeholders are written with their fixed names and are not
		' localized.
		txtCurrentCtl.SelectedText = "%USERNAME%"
	End Sub
	Private Sub TagToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TagToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001051") & "%"
	End Sub
	Private Sub KalenderwocheToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KalenderwocheToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001052") & "%"
	End Sub
	Private Sub MonatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonatToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001053") & "%"
	End Sub
	Private Sub JahrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JahrToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001054") & "%"
	End Sub
	Private Sub PersonNachnameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersonNachnameToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001047") & "%"
	End Sub
	Private Sub PersonKennungToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersonKennungToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001144") & "%"
	End Sub
	Private Sub PersonIDToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PersonIDToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001048") & "%"
	End Sub
	Private Sub FirmaFirmennameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirmaFirmennameToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001049") & "%"
	End Sub
	Private Sub FirmaKennungToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirmaKennungToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001145") & "%"
	End Sub
	Private Sub FirmaIDToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirmaIDToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001050") & "%"
	End Sub
	Private Sub ZusatzBezeichnungToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZusatzBezeichnungToolStripMenuItem.Click
		' Additional-field placeholders take the composite form %<prefix>_suffix%, built from two
		' localized strings.
		txtCurrentCtl.SelectedText = "%<" & GetCultureString("001056") & ">_" & GetCultureString("001057") & "%"
	End Sub
	Private Sub ZusatzIDToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZusatzIDToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%<" & GetCultureString("001056") & ">_" & GetCultureString("001058") & "%"
	End Sub
	Private Sub cRMProjektverzeichnisToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cRMProjektverzeichnisToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%PRJDIR%"
	End Sub
	Private Sub TempverzeichnisToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TempverzeichnisToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%TEMP%"
	End Sub
	Private Sub EigeneDateienToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EigeneDateienToolStripMenuItem1.Click
		txtCurrentCtl.SelectedText = "%" & GetCultureString("001055") & "%"
	End Sub
	Private Sub ProfilverzeichnisAktBenutzerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfilverzeichnisAktBenutzerToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%USERPROFILE%"
	End Sub
	Private Sub ProfilverzeichnisAlleBenutzerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfilverzeichnisAlleBenutzerToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%ALLUSERSPROFILE%"
	End Sub
	Private Sub OeffentlicherOrdnerabVistaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OeffentlicherOrdnerabVistaToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%PUBLIC%"
	End Sub
	Private Sub GemeinsameDateienToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GemeinsameDateienToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%COMMONPROGRAMFILES%"
	End Sub
	Private Sub AnwendungsdatenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnwendungsdatenToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%APPDATA%"
	End Sub
	Private Sub HomeVerzeichnisToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HomeVerzeichnisToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%HOMEPATH%"
	End Sub
	Private Sub HomeLaufwerkToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HomeLaufwerkToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%HOMEDRIVE%"
	End Sub
	Private Sub WindowsLaufwerkToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WindowsLaufwerkToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%SYSTEMDRIVE%"
	End Sub
	Private Sub DomaenennameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomaenennameToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%USERDOMAIN%"
	End Sub
	Private Sub DomaenenservernameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomaenenservernameToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%LOGONSERVER%"
	End Sub
	Private Sub ComputernameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComputernameToolStripMenuItem.Click
		txtCurrentCtl.SelectedText = "%COMPUTERNAME%"
	End Sub
	''' <summary>
	''' Picks the first candidate name, in the order written, that exactly matches a view's display
	''' text, and stores it in the matching cRM view setting. Example: if the list holds both
	''' "Kontakte" and "Personen", PersonView gets "Personen". "Kontakte" is also a CommView
	''' candidate, so both settings can end up with the same view. With no match, the setting keeps
	''' its current value.
	''' </summary>
	Private Sub SetcRMView(InternalName As String)
		Dim FoundViews() As String = Nothing
		Dim ViewName As String = String.Empty

		Select Case InternalName
			Case "CommView"
				FoundViews = Split("Kommunikation,Kommunikationen,Aktivitäten,Aktivitaeten,Kontakte,Activities,Dokumente,Documents", ",")
			Case "PersonView"
				FoundViews = Split("Personen,Kontakte,Ansprechpartner,Contacts,Persons", ",")
			Case "CompanyView"
				FoundViews = Split("Firmen,Organisationen,Institutionen,Einrichtungen,Adressen,Companies", ",")
			Case "EmployeeView"
				FoundViews = Split("Mitarbeiter,cmbt_View_Users,Benutzer", ",")
			Case "DistributionView"
				FoundViews = Split("Verteiler,Newsletter", ",")
		End Select


		' The outer loop runs over the candidates and the inner loop over the views, so the
		' candidate order decides the priority, not the view order.
		For k As Int32 = FoundViews.GetLowerBound(0) To FoundViews.GetUpperBound(0)
			For i As Integer = 0 To vlcRMViews.ValueListItems.Count - 1
				If vlcRMViews.ValueListItems(i).DisplayText = FoundViews(k) Then
					ViewName = FoundViews(k)
					Exit For
				End If
			Next
			If ViewName.Length > 0 Then Exit For
		Next

		If ViewName.Trim.Length > 0 Then
			Select Case InternalName
				Case "CommView"
					objConnector.Settings.cRM_CommView = ViewName
				Case "PersonView"
					objConnector.Settings.cRM_PersonView = ViewName
				Case "CompanyView"
					objConnector.Settings.cRM_CompanyView = ViewName
				Case "EmployeeView"
					objConnector.Settings.cRM_EmployeeView = ViewName
				Case "DistributionView"
					objConnector.Settings.cRM_DistributionView = ViewName
			End Select
		End If
	End Sub
	''' <summary>
	''' True if either "Verteiler" or "Newsletter" exists as a view display text. A later candidate
	''' that is not found does not reset an earlier hit.
	''' </summary>
	Private Function HasDistributionView() As Boolean
		Dim LookingFor() As String = Split("Verteiler,Newsletter", ",")
		Dim ret As Boolean = False

		For i As Int32 = LookingFor.GetLowerBound(0) To LookingFor.GetUpperBound(0)
			For j As Integer = 0 To vlcRMViews.ValueListItems.Count - 1
				If vlcRMViews.ValueListItems(j).DisplayText = LookingFor(i) Then
					ret = (LookingFor(i).Length > 0)
					Exit For
				End If
			Next
		Next

		Return ret
	End Function
	''' <summary>
	''' Uses the same candidate-priority search as SetcRMView but only returns the name without
	''' storing it. Returns an empty string when no candidate matches a view.
	''' </summary>
	Private Function GetcRMLinkViewName(InternalName As String) As String
		Dim FoundViews() As String = Nothing
		Dim ViewName As String = String.Empty

		Select Case InternalName
			Case "CampaignView"
				FoundViews = Split("Kampagnen,Campaigns", ",")
			Case "Campaign_zView"
				FoundViews = Split("Kampagnenbuchungen,zKampagnen,z_Kampagnen,ZKampagnen,Z_Kampagnen,Kampagnenzuordnung,Kampagnenteilnehmer,CampaignAssignment", ",")
			Case "ActionView"
				FoundViews = Split("Aktionen", ",")
			Case "Action_zView"
				FoundViews = Split("Aktionszuordnungen,Aktionszuordnung,Aktionzuordnung,Aktionsteilnehmer,Aktionsbuchungen", ",")
			Case "ProjectView"
				FoundViews = Split("Projekte,Projects", ",")
			Case "Project_zView"
				FoundViews = Split("Projektzuordnung,ProjectAssignment", ",")
			Case "ServiceView"
				FoundViews = Split("Support,Service,Complaints,Beschwerden,Supportaktivitäten,SupportActivities", ",")
			Case "LeadmanagementView"
				FoundViews = Split("Leadmanagement", ",")
		End Select


		' As in SetcRMView, the first candidate found wins, regardless of the sort order of
		' vlcRMViews.
		For k As Int32 = FoundViews.GetLowerBound(0) To FoundViews.GetUpperBound(0)
			For i As Integer = 0 To vlcRMViews.ValueListItems.Count - 1
				If vlcRMViews.ValueListItems(i).DisplayText = FoundViews(k) Then
					ViewName = FoundViews(k)
					Exit For
				End If
			Next
			If ViewName.Length > 0 Then Exit For
		Next

		Return ViewName
	End Function

#End Region

End Class
