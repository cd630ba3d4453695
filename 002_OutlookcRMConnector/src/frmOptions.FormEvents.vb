Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Outlook_cRMConnector.clsZuordnungsdefinition
Imports Outlook_cRMConnector.clsSetupDatamodelQueries
Imports Outlook_cRMConnector.clsSQLCOM
Imports Microsoft.Office.Interop.Outlook
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports UNI_Logger
Imports Infragistics.Win.UltraWinEditors

Partial Public Class frmOptions
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Rebuilds every localized caption, combo item and tooltip from the culture strings, so it can
	''' run again whenever the language changes. It does nothing while the form is closing.
	''' </summary>
	Private Sub Language_Changed()
		If bolClosing = True Then Exit Sub
		Cursor = Cursors.WaitCursor
		Text = GetCultureString("000508") 'Arbeitsmodus
		UltraTabControl2.Tabs("Function").Text = GetCultureString("000522") 'Funktion
		UltraTabControl2.Tabs("Project").Text = GetCultureString("000523") 'Projekt
		UltraTabControl2.Tabs("General").Text = GetCultureString("000524") 'Allgemein

		' The items are added in a fixed order because cmbWorkMode_SelectedIndexChanged stores
		' SelectedIndex directly as AllowedModes. Reordering or inserting items changes the stored
		' mode and the tabs that are shown.
		With cmbWorkMode.Items
			.Clear()
			.Add(GetCultureString("000525")) 'Netzwerk und lokal
			.Add(GetCultureString("000526")) 'Nur Netzwerk
			.Add(GetCultureString("000527")) 'Nur lokal
		End With

		' Each control gets its own UltraToolTipInfo instance, created fresh on every language
		' change.
		Dim objUltraToolTipInfo As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo.ToolTipTextFormatted = GetCultureString("000528") 'Legt den Modus fest, nach welchem die cRM-Verbindung konfiguriert wird.
		UltraToolTipManager1.SetUltraToolTip(cmbWorkMode, objUltraToolTipInfo)

		chkAutoSwitch.Text = GetCultureString("000529") 'AutoSwitch

		Dim objUltraToolTipInfo2 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo2.ToolTipTextFormatted = GetCultureString("000530") 'Prüft beim Öffnen von Outlook, welcher Datenbankpfad zugänglich ist. Ist der Netzwerk-Datenbankpfad zugänglich, wird in den Modus 'Netzwerk' geschaltet, ansonsten 'Lokal'.
		UltraToolTipManager1.SetUltraToolTip(chkAutoSwitch, objUltraToolTipInfo2)

		lblWorkmode.Text = GetCultureString("000531") 'Arbeitsmodus konfigurieren

		btnClose.Text = GetCultureString("000244") 'Schließen

		Dim objUltraToolTipInfo3 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo3.ToolTipTextFormatted = GetCultureString("000532") 'Optionen schließen
		UltraToolTipManager1.SetUltraToolTip(btnClose, objUltraToolTipInfo3)

		lblView.Text = GetCultureString("000533") 'Ansicht

		btnLicense.Text = GetCultureString("000534") 'Lizenzdaten

		Dim objUltraToolTipInfo4 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo4.ToolTipTextFormatted = GetCultureString("000535") 'Zeigt die Lizenzdaten für dieses Produkt an.
		UltraToolTipManager1.SetUltraToolTip(btnLicense, objUltraToolTipInfo4)

		lblLicense.Text = GetCultureString("000536") 'Lizenz

		btnSaveSettings.Text = GetCultureString("000537") 'Einstellungen auf cRM-Projektverzeichnis speichern

		Dim objUltraToolTipInfo5 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo5.ToolTipTextFormatted = GetCultureString("000538")
		UltraToolTipManager1.SetUltraToolTip(btnSaveSettings, objUltraToolTipInfo5)

		btnLoadSettings.Text = GetCultureString("000539") 'Einstellungen laden

		Dim objUltraToolTipInfo6 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo6.ToolTipTextFormatted = GetCultureString("000540") 'Lädt die im Netzwerk-cRM-Projektverzeichnis abgelegten Einstellungen in Addin und lokale Projektverzeichnisse.
		UltraToolTipManager1.SetUltraToolTip(btnLoadSettings, objUltraToolTipInfo6)

		lblSettings.Text = GetCultureString("000541") 'Einstellungen

		btnExpandProps.Text = GetCultureString("000589") 'Alle aufklappen

		Dim objUltraToolTipInfo7 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo7.ToolTipTextFormatted = GetCultureString("000590") 'Alle Gruppen der Einstellungsliste aufklappen.
		UltraToolTipManager1.SetUltraToolTip(btnExpandProps, objUltraToolTipInfo7)

		btnCollapseProps.Text = GetCultureString("000591") 'Alle zuklappen

		Dim objUltraToolTipInfo8 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo8.ToolTipTextFormatted = GetCultureString("000592") 'Alle Gruppen der Einstellungsliste zuklappen.
		UltraToolTipManager1.SetUltraToolTip(btnCollapseProps, objUltraToolTipInfo8)

		lblStructure.Text = GetCultureString("000593") 'Projektstruktur

		btnAutoModel.Text = GetCultureString("000594") 'Datenmodell erstellen

		Dim objUltraToolTipInfo9 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo9.ToolTipTextFormatted = GetCultureString("000595") 'Erstelle und pflege automatisch das cRM-Datenmodell
		UltraToolTipManager1.SetUltraToolTip(btnAutoModel, objUltraToolTipInfo9)


		btnForceTriggers.Text = GetCultureString("001127")
		Dim objUltraToolTipInfo10 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo10.ToolTipTextFormatted = GetCultureString("001128") 'Löscht alle Triggerdefinitionen und erstellt diese neu.
		UltraToolTipManager1.SetUltraToolTip(btnForceTriggers, objUltraToolTipInfo10)


		lblDatamodel.Text = GetCultureString("000596") 'Datenmodell


		UltraTabControl1.Tabs("Net").Text = GetCultureString("000542") ' Netzwerk
		UltraTabControl1.Tabs("Local").Text = GetCultureString("000543") 'Lokal
		UltraTabControl1.Tabs("General").Text = GetCultureString("000544") 'Allgemein
		grpcRM_Net.Text = GetCultureString("000545") 'cRM-Server
		Label7.Text = GetCultureString("000546") 'Projektpfad

		Dim objUltraToolTipInfo19 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo19.ToolTipTextFormatted = GetCultureString("000547") 'Enthält die Pfade der Outlookdateien bzw. Exportdateien sowie Prozessentscheidungen und Bausteine.
		UltraToolTipManager1.SetUltraToolTip(txtProjectPath_Net, objUltraToolTipInfo19)

		Dim objUltraToolTipInfo20 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo20.ToolTipTextFormatted = GetCultureString("000548") 'Dialog zur Auswahl des cRM-Projektpfades öffnen.

		UltraToolTipManager1.SetUltraToolTip(btnProjectPath_Net, objUltraToolTipInfo20)
		Label8.Text = GetCultureString("000549") 'Fotoverzeichnis
		Dim objUltraToolTipInfo21 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo21.ToolTipTextFormatted = GetCultureString("000550") 'Pfad für Kontaktbilder, Profilbilder wie z.B. des Windows-Benutzers.
		UltraToolTipManager1.SetUltraToolTip(txtPhotoPath_Net, objUltraToolTipInfo21)

		Dim objUltraToolTipInfo22 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo22.ToolTipTextFormatted = GetCultureString("000551") 'Dialog zur Auswahl des Fotopfades öffnen.
		UltraToolTipManager1.SetUltraToolTip(btnPhotoPath_Net, objUltraToolTipInfo22)

		Label6.Text = GetCultureString("000552") 'cRM-Benutzer

		Dim objUltraToolTipInfo23 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo23.ToolTipTextFormatted = GetCultureString("000553") 'cRM-Benutzer auswählen für den dieses Addin die Kontaktsynchronisation vornehmen soll. Zur Anmeldung wird der Benutzer und sein Kennwort benötigt.
		UltraToolTipManager1.SetUltraToolTip(cmbcRMUser_Net, objUltraToolTipInfo23)

		Label21.Text = GetCultureString("000554") 'cRM-Passwort
		Dim objUltraToolTipInfo24 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo24.ToolTipTextFormatted = GetCultureString("000555") 'Kennwort des cRM-Benutzers.
		UltraToolTipManager1.SetUltraToolTip(txtcRMPW_Net, objUltraToolTipInfo24)


		grpConnection_Net.Text = GetCultureString("000556") 'Verbindung

		Label1.Text = GetCultureString("000557") 'Messagingserver
		Dim objUltraToolTipInfo25 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo25.ToolTipTextFormatted = GetCultureString("000558") 'Geben Sie den SQL-Servernamen, Instanzname oder die IP-Adresse ein, oder wählen Sie einen aus der Liste der gefundenen Server aus.
		UltraToolTipManager1.SetUltraToolTip(cmbServer_Net, objUltraToolTipInfo25)

		Label2.Text = GetCultureString("000559") 'Messagingdatenbank
		Dim objUltraToolTipInfo26 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo26.ToolTipTextFormatted = GetCultureString("000560") 'Namen der SQL-Datenbank eingeben oder einen aus der Liste der Datenbanken des Servers auswählen.
		UltraToolTipManager1.SetUltraToolTip(cmbDatabase_Net, objUltraToolTipInfo26)

		GroupBox4.Text = GetCultureString("000561") ' Authentifizierung
		Label3.Text = GetCultureString("000562") ' Benutzername und Kennw&ort eingeben:

		rbAuth_Win_Net.Text = GetCultureString("000563") 'Windows-Authentifizierung
		Dim objUltraToolTipInfo27 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo27.ToolTipTextFormatted = GetCultureString("000564") '    Windows-Anmeldeinformationen verwenden
		UltraToolTipManager1.SetUltraToolTip(rbAuth_Win_Net, objUltraToolTipInfo27)

		rbAuth_SQL_Net.Text = GetCultureString("000565") 'SQL-Server-Authentifizierung
		Dim objUltraToolTipInfo28 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo28.ToolTipTextFormatted = GetCultureString("000566") ' Die Benutzername und Kennwort eingeben, um eine Verbindung mit einer SQL-Instanz aufzubauen

		UltraToolTipManager1.SetUltraToolTip(rbAuth_SQL_Net, objUltraToolTipInfo28)

		Label4.Text = GetCultureString("000567") 'Benutzername
		Dim objUltraToolTipInfo29 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo29.ToolTipTextFormatted = GetCultureString("000568") 'Geben Sie den SQL-Benutzer ein, den Sie verwenden wollen.
		UltraToolTipManager1.SetUltraToolTip(cmbSQLUser_Net, objUltraToolTipInfo29)

		Label5.Text = GetCultureString("000569") ' Kennwort
		Dim objUltraToolTipInfo30 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo30.ToolTipTextFormatted = GetCultureString("000570") 'Geben Sie das Kennwort des ausgewählten Benutzers ein.
		UltraToolTipManager1.SetUltraToolTip(txtSQLPassword_Net, objUltraToolTipInfo30)


		btnConnTest_Net.Text = GetCultureString("000571") ' Verbindung testen
		Dim objUltraToolTipInfo31 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo31.ToolTipTextFormatted = GetCultureString("000572") ' Prüft ob die eingetragenen Daten für eine Verbindung zum Server genutzt werden können.
		UltraToolTipManager1.SetUltraToolTip(btnConnTest_Net, objUltraToolTipInfo31)


		grpDump_Net.Text = GetCultureString("000573") '   Nach der Synchronisation
		Label19.Text = GetCultureString("000574") 'Synchronisationsdaten aggregieren:

		rbDump_None_Net.Text = GetCultureString("000575") 'Keine
		Dim objUltraToolTipInfo32 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo32.ToolTipTextFormatted = GetCultureString("000576")
		UltraToolTipManager1.SetUltraToolTip(rbDump_None_Net, objUltraToolTipInfo32)

		rbDump_Folder_Net.Text = GetCultureString("000577") '...nach "cRM-Projektverzeichnis\Data\" kopieren
		Dim objUltraToolTipInfo33 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo33.ToolTipTextFormatted = GetCultureString("000578") 'Die Synchronisationsdaten als SQL-Skripte in den cRM-Datenordner kopieren.  
		UltraToolTipManager1.SetUltraToolTip(rbDump_Folder_Net, objUltraToolTipInfo33)

		rbDump_Database_Net.Text = GetCultureString("000579") 'Datenbank leeren und alle Daten löschen 
		Dim objUltraToolTipInfo34 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo34.ToolTipTextFormatted = GetCultureString("000580") 'Die Messagningdatenbank leeren, alle Daten aus Basis und Abhängigen Tabellen löschen.  
		UltraToolTipManager1.SetUltraToolTip(rbDump_Database_Net, objUltraToolTipInfo34)


		Label18.Text = GetCultureString("000587") 'Verzeichnis
		Dim objUltraToolTipInfo35 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo35.ToolTipTextFormatted = GetCultureString("000588") 'Pfad zum Dumpverzeichnis
		UltraToolTipManager1.SetUltraToolTip(txtDumpPath_Net, objUltraToolTipInfo35)

		Dim objUltraToolTipInfo36 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo36.ToolTipTextFormatted = GetCultureString("000581") 'Dialog zur Auswahl des Pfades öffnen.
		UltraToolTipManager1.SetUltraToolTip(btnDumpPath_Net, objUltraToolTipInfo36)

		' The Local tab uses the same text keys as the Net tab, so the two tabs show matching
		' captions in every language.
		grpcRM_Local.Text = GetCultureString("000545") 'cRM-Server
		Label10.Text = GetCultureString("000546") 'Projektpfad
		Dim objUltraToolTipInfo38 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo38.ToolTipTextFormatted = GetCultureString("000547") 'Enthält die Pfade der Outlookdateien bzw. Exportdateien sowie Prozessentscheidungen und Bausteine.
		UltraToolTipManager1.SetUltraToolTip(txtProjectPath_Local, objUltraToolTipInfo38)

		Dim objUltraToolTipInfo39 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo39.ToolTipTextFormatted = GetCultureString("000548") 'Dialog zur Auswahl des cRM-Projektpfades öffnen.

		UltraToolTipManager1.SetUltraToolTip(btnProjectPath_Local, objUltraToolTipInfo39)
		Label9.Text = GetCultureString("000549") 'Fotoverzeichnis
		Dim objUltraToolTipInfo40 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo40.ToolTipTextFormatted = GetCultureString("000550") 'Pfad für Kontaktbilder, Profilbilder wie z.B. des Windows-Benutzers.
		UltraToolTipManager1.SetUltraToolTip(txtPhotoPath_Local, objUltraToolTipInfo40)

		Dim objUltraToolTipInfo41 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo41.ToolTipTextFormatted = GetCultureString("000551") 'Dialog zur Auswahl des Fotopfades öffnen.
		UltraToolTipManager1.SetUltraToolTip(btnPhotoPath_Local, objUltraToolTipInfo41)

		Label11.Text = GetCultureString("000552") 'cRM-Benutzer

		Dim objUltraToolTipInfo42 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo42.ToolTipTextFormatted = GetCultureString("000553") 'cRM-Benutzer auswählen für den dieses Addin die Kontaktsynchronisation vornehmen soll. Zur Anmeldung wird der Benutzer und sein Kennwort benötigt.
		UltraToolTipManager1.SetUltraToolTip(cmbcRMUser_Local, objUltraToolTipInfo42)

		Label22.Text = GetCultureString("000554") ' cRM-Passwort
		Dim objUltraToolTipInfo43 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo43.ToolTipTextFormatted = GetCultureString("000555") 'Kennwort des cRM-Benutzers.
		UltraToolTipManager1.SetUltraToolTip(txtcRMPW_Local, objUltraToolTipInfo43)

		grpConnection_Local.Text = GetCultureString("000556") 'Verbindung

		Label16.Text = GetCultureString("000557") 'Messagingserver
		Dim objUltraToolTipInfo44 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo44.ToolTipTextFormatted = GetCultureString("000558") ' Geben Sie den SQL-Servernamen, Instanzname oder die IP-Adresse ein, oder wählen Sie einen aus der Liste der gefundenen Server aus.
		UltraToolTipManager1.SetUltraToolTip(cmbServer_Local, objUltraToolTipInfo44)

		Label15.Text = GetCultureString("000559") ' Messagingdatenbank
		Dim objUltraToolTipInfo45 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo45.ToolTipTextFormatted = GetCultureString("000560") 'Namen der SQL-Datenbank eingeben oder einen aus der Liste der Datenbanken des Servers auswählen.
		UltraToolTipManager1.SetUltraToolTip(cmbDatabase_Local, objUltraToolTipInfo45)


		GroupBox7.Text = GetCultureString("000561") 'Anmeldedaten
		Label14.Text = GetCultureString("000562") ' Benutzername und Kennwort eingeben:

		rbAuth_Win_Local.Text = GetCultureString("000563") 'Windows-Authentifizierung
		Dim objUltraToolTipInfo46 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo46.ToolTipTextFormatted = GetCultureString("000564") '    Windows-Anmeldeinformationen verwenden
		UltraToolTipManager1.SetUltraToolTip(rbAuth_Win_Local, objUltraToolTipInfo46)

		rbAuth_SQL_Local.Text = GetCultureString("000565") 'SQL-Server-Authentifizierung
		Dim objUltraToolTipInfo47 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo47.ToolTipTextFormatted = GetCultureString("000566") ' Die Benutzername und Kennwort eingeben, um eine Verbindung mit einer SQL-Instanz aufzubauen

		UltraToolTipManager1.SetUltraToolTip(rbAuth_SQL_Local, objUltraToolTipInfo47)

		Label13.Text = GetCultureString("000567") 'Benutzername
		Dim objUltraToolTipInfo48 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo48.ToolTipTextFormatted = GetCultureString("000568") 'Geben Sie den SQL-Benutzer ein, den Sie verwenden wollen.
		UltraToolTipManager1.SetUltraToolTip(cmbSQLUser_Local, objUltraToolTipInfo48)

		Label12.Text = GetCultureString("000569") ' Kennwort
		Dim objUltraToolTipInfo49 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo49.ToolTipTextFormatted = GetCultureString("000570") 'Geben Sie das Kennwort des ausgewählten Benutzers ein.
		UltraToolTipManager1.SetUltraToolTip(txtSQLPassword_Local, objUltraToolTipInfo49)

		btnConnTest_Local.Text = GetCultureString("000571") ' Verbindung testen
		Dim objUltraToolTipInfo50 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo50.ToolTipTextFormatted = GetCultureString("000572") ' Prüft ob die eingetragenen Daten für eine Verbindung zum Server genutzt werden können.
		UltraToolTipManager1.SetUltraToolTip(btnConnTest_Local, objUltraToolTipInfo50)


		grpDump_Local.Text = GetCultureString("000573") '   Nach der Synchronisation
		Label20.Text = GetCultureString("000574") 'Synchronisationsdaten aggregieren:

		rbDump_None_Local.Text = GetCultureString("000575") 'Keine
		Dim objUltraToolTipInfo51 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo51.ToolTipTextFormatted = GetCultureString("000576")
		UltraToolTipManager1.SetUltraToolTip(rbDump_None_Local, objUltraToolTipInfo51)

		rbDump_Folder_Local.Text = GetCultureString("000822")
		Dim objUltraToolTipInfo52 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo52.ToolTipTextFormatted = GetCultureString("000578") 'Die Synchronisationsdaten als SQL-Skripte in den cRM-Datenordner kopieren.  
		UltraToolTipManager1.SetUltraToolTip(rbDump_Folder_Local, objUltraToolTipInfo52)

		rbDump_Database_Local.Text = GetCultureString("000579") 'Datenbank leeren und alle Daten löschen 
		Dim objUltraToolTipInfo53 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo53.ToolTipTextFormatted = GetCultureString("000580") 'Die Messagningdatenbank leeren, alle Daten aus Basis und Abhängigen Tabellen löschen.  
		UltraToolTipManager1.SetUltraToolTip(rbDump_Database_Local, objUltraToolTipInfo53)


		Label17.Text = GetCultureString("000587") 'Verzeichnis
		Dim objUltraToolTipInfo54 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo54.ToolTipTextFormatted = GetCultureString("000588") 'Pfad zum Dumpverzeichnis
		UltraToolTipManager1.SetUltraToolTip(txtDumpPath_Local, objUltraToolTipInfo54)

		Dim objUltraToolTipInfo55 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo55.ToolTipTextFormatted = GetCultureString("000581") 'Dialog zur Auswahl des Pfades öffnen.
		UltraToolTipManager1.SetUltraToolTip(btnDumpPath_Local, objUltraToolTipInfo55)


		Dim objUltraToolTipInfo13 As New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
		objUltraToolTipInfo13.ToolTipTextFormatted = GetCultureString("000521") 'Der globale Suchfilter bezieht sich auf die Spalte "Standard" und sucht nach allem welches mit dem Suchbegriff beginnt. Feldbezogene Filterbefehle müssen vorangestellt werden: z.B.: Kategorie=Addin;Name=*Name*. Mit --Leeren-- wird es möglich, alle Felder eines bestimmten Wertes zu löschen. 
		UltraToolTipManager1.SetUltraToolTip(grdGeneral, objUltraToolTipInfo13)

		GroupBox1.Text = GetCultureString("000582") 'Projektvariablen
		BenutzervariablenToolStripMenuItem.Text = GetCultureString("001146")
		BenutzernameToolStripMenuItem.Text = GetCultureString("001147")
		BenutzerIDToolStripMenuItem.Text = GetCultureString("001148")
		WindowsBenutzernameToolStripMenuItem.Text = GetCultureString("001149")
		DatumsvariablenToolStripMenuItem.Text = GetCultureString("001150")
		TagToolStripMenuItem.Text = GetCultureString("001151")
		KalenderwocheToolStripMenuItem.Text = GetCultureString("001152")
		MonatToolStripMenuItem.Text = GetCultureString("001153")
		JahrToolStripMenuItem.Text = GetCultureString("001154")
		KontaktvariablenToolStripMenuItem.Text = GetCultureString("001155")
		PersonNachnameToolStripMenuItem.Text = GetCultureString("001156")
		PersonKennungToolStripMenuItem.Text = GetCultureString("001157")
		PersonIDToolStripMenuItem.Text = GetCultureString("001158")
		FirmaFirmennameToolStripMenuItem.Text = GetCultureString("001159")
		FirmaKennungToolStripMenuItem.Text = GetCultureString("001160")
		FirmaIDToolStripMenuItem.Text = GetCultureString("001161")
		ZuordnungsvariablenToolStripMenuItem.Text = GetCultureString("001162")
		ZusatzBezeichnungToolStripMenuItem.Text = GetCultureString("001163")
		ZusatzIDToolStripMenuItem.Text = GetCultureString("001164")
		SystemvariablenToolStripMenuItem.Text = GetCultureString("001165")
		cRMProjektverzeichnisToolStripMenuItem.Text = GetCultureString("001166")
		TempverzeichnisToolStripMenuItem.Text = GetCultureString("001167")
		EigeneDateienToolStripMenuItem1.Text = GetCultureString("001168")
		ProfilverzeichnisAktBenutzerToolStripMenuItem.Text = GetCultureString("001169")
		ProfilverzeichnisAlleBenutzerToolStripMenuItem.Text = GetCultureString("001170")
		OeffentlicherOrdnerabVistaToolStripMenuItem.Text = GetCultureString("001171")
		GemeinsameDateienToolStripMenuItem.Text = GetCultureString("001172")
		AnwendungsdatenToolStripMenuItem.Text = GetCultureString("001173")
		HomeVerzeichnisToolStripMenuItem.Text = GetCultureString("001174")
		HomeLaufwerkToolStripMenuItem.Text = GetCultureString("001175")
		WindowsLaufwerkToolStripMenuItem.Text = GetCultureString("001176")
		DomaenennameToolStripMenuItem.Text = GetCultureString("001177")
		DomaenenservernameToolStripMenuItem.Text = GetCultureString("001178")
		ComputernameToolStripMenuItem.Text = GetCultureString("001179")
		' Runs after all captions are set, and the normal cursor comes back only after it has
		' finished.
		Load_GeneralOptions()
		Cursor = Cursors.Default
	End Sub
	''' <summary>
	''' The theme colour is applied again on every paint, so the form and its panels follow the
	''' current theme colour without being reopened.
	''' </summary>
	Private Sub frmOptions_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		BackColor = objOLAddinModule.ThemeBackColor
		Panel_Net.BackColor = objOLAddinModule.ThemeBackColor
		grpConnection_Net.BackColor = objOLAddinModule.ThemeBackColor
		grpcRM_Net.BackColor = objOLAddinModule.ThemeBackColor
		grpDump_Net.BackColor = objOLAddinModule.ThemeBackColor

		Panel_Local.BackColor = objOLAddinModule.ThemeBackColor
		grpConnection_Local.BackColor = objOLAddinModule.ThemeBackColor
		grpcRM_Local.BackColor = objOLAddinModule.ThemeBackColor
		grpDump_Local.BackColor = objOLAddinModule.ThemeBackColor
	End Sub
	Private Sub frmOptions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim bolCancel As Boolean = False
		' Set bolClosing before anything else so that Language_Changed does nothing while the form
		' shuts down. If the close is cancelled below, the flag is set back to False.
		bolClosing = True
		' Finish the options grid first so that MissingRequired below reflects the latest edits.
		FinalizeOptionsGrid()
		If objPropertyGrid IsNot Nothing Then
			If objPropertyGrid.MissingRequired = True Then
				' Answering No keeps the form open so the missing required values can be filled
				' in. Yes closes it with those values still missing.
				If MyMsgBox(GetCultureString("000483"), MsgBoxStyle.YesNo + MsgBoxStyle.Critical, GetCultureString("000484")) = MsgBoxResult.No Then
					bolCancel = True
				End If
			End If
			' ParentFormClosing is only called when the form really closes, so a cancelled close
			' leaves the grid as it was.
			If bolCancel = False Then objPropertyGrid.ParentFormClosing()
		End If
		' Position, grid width and reconnecting only happen on a real close, never on a cancelled
		' one.
		If bolCancel = False Then
			'Save Position
			objConnector.Settings.Form_SavePosition(Me)
			' The width of the general grid is kept in the settings under "Optionen.Allgemein".
			objConnector.Settings.Item("Optionen.Allgemein") = grdGeneral.Width
			If bolBaseSettingsChanged = True Then
				With objConnector
					If .CurrentMode <> clsConnector.ConnectorMode.InActive Then
						Cursor = Cursors.WaitCursor
						' Capture the current mode before switching, because SetMode(InActive)
						' changes CurrentMode and the mode to return to would otherwise be lost.
						Dim _NewMode As clsConnector.ConnectorMode = .CurrentMode
						' Switching to InActive and back to the same mode makes the connector
						' reconnect with the changed base settings. An inactive connector is left
						' as it is.
						.SetMode(clsConnector.ConnectorMode.InActive)
						.SetMode(_NewMode)
						Cursor = Cursors.Default
					End If
				End With

			End If
		Else
			' Reset bolClosing so that Language_Changed works again on the form that stays open.
			bolClosing = False
			e.Cancel = True
		End If
	End Sub
	''' <summary>
	''' Runs whenever the selection changes and writes the mode into the settings at once, not when
	''' the form closes.
	''' </summary>
	Private Sub cmbWorkMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbWorkMode.SelectedIndexChanged
		Dim _NewMode As Integer = cmbWorkMode.SelectedIndex
		Dim _OldMode As Integer = objConnector.Settings.AllowedModes

		' The flag is assigned here rather than combined with its old value, so it reflects only
		' whether this selection differs from the stored mode.
		bolBaseSettingsChanged = Not _NewMode = _OldMode

		' Store the new mode before the visibility checks below, because bolShowSettings reads
		' .AllowedModes and must see the new value.
		objConnector.Settings.AllowedModes = _NewMode

		' The shown parts depend on the index. 0 shows AutoSwitch and both tabs, 1 shows only the
		' Net tab, and 2 shows only the Local tab.
		chkAutoSwitch.Visible = _NewMode = 0
		UltraTabControl1.Tabs("Net").Visible = _NewMode < 2
		UltraTabControl1.Tabs("Local").Visible = Not _NewMode = 1

		With objConnector.Settings
			Dim bolShowSettings As Boolean
			' The settings buttons are only shown when all of these hold: settings are editable, a
			' network is available, the mode is not LocalOnly, and a network project path is set.
			' Network availability is checked only at the moment the mode changes.
			bolShowSettings = .SettingsEditable AndAlso
				NetworkInterface.GetIsNetworkAvailable AndAlso
				Not .AllowedModes = clsConnector.ConnectorModes.LocalOnly AndAlso
				Not .cRM_NetPath.Length = 0

			lblSettings.Visible = bolShowSettings

			' Saving also needs a network cRM user, so the Save button can stay hidden while the
			' Load button is shown.
			btnSaveSettings.Visible = bolShowSettings AndAlso
				.cRM_NetUser.Length > 0

			btnLoadSettings.Visible = bolShowSettings

		End With
	End Sub
	''' <summary>
	''' The AutoSwitch choice is stored as soon as the box is toggled, not when the form closes.
	''' </summary>
	Private Sub chkAutoSwitch_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoSwitch.CheckedChanged
		objConnector.Settings.Mode_AutoSwitch = chkAutoSwitch.Checked
	End Sub
	''' <summary>
	''' Writes the current settings to the network project folder.
	''' </summary>
	Private Sub btnSaveSettings_Click(sender As Object, e As EventArgs) Handles btnSaveSettings.Click
		If objConnector.Settings.SaveSettings Then
			' After a successful save, the Load button is enabled only if the template file now
			' exists. On failure, the button state is left unchanged.
			btnLoadSettings.Enabled = My.Computer.FileSystem.FileExists(objConnector.Settings.GetTemplatePath)
			MyMsgBox(GetCultureString("000485"), MsgBoxStyle.Information + MsgBoxStyle.SystemModal, GetCultureString("000486"))
		Else
			MyMsgBox(GetCultureString("000487"), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, GetCultureString("000486"))

		End If
	End Sub
	''' <summary>
	''' Restores the settings from the network project folder and reloads everything the form shows
	''' from them.
	''' </summary>
	Private Sub btnLoadSettings_Click(sender As Object, e As EventArgs) Handles btnLoadSettings.Click
		Cursor = Cursors.WaitCursor
		If objConnector.Settings.RestoreSettings Then
			' The wait cursor is set again after each step so it stays on until all three steps
			' have run, even if one of them sets the cursor back.
			Cursor = Cursors.WaitCursor

			' bolLoading is True only while the three reload steps below run, and it is cleared
			' right after them.
			bolLoading = True

			SetBaseSettings()
			Cursor = Cursors.WaitCursor
			LoadOptions()
			Cursor = Cursors.WaitCursor
			Load_GeneralOptions()

			bolLoading = False

			' Mark the base settings as changed so that closing the form reconnects an active
			' connector with the restored settings.
			bolBaseSettingsChanged = True
			Cursor = Cursors.Default
		Else
			' Restore the normal cursor before the error message so that it does not show while
			' the message waits for the user.
			Cursor = Cursors.Default
			MyMsgBox(GetCultureString("000488"), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, GetCultureString("000482"))
		End If
	End Sub

End Class
