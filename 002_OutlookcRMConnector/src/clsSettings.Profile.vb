' Upgrades the connector's stored registry settings from the recorded settings version to the
' current SettingsVersion, then makes sure user folder settings exist. InitializeProfile reads the
' stored version and applies each conversion step above it in ascending order, renaming, moving
' and deleting keys across the Master, Template and User scopes and updating class properties such
' as the dump directories and data model fields. It builds a text report of the steps, stamps the
' new version and logs the report as a warning. A stored version of 0 takes a shorter path that
' converts only dump modes and mail links and checks the employee settings. The migration and the
' folder check sit in separate Try blocks, so a failed upgrade is logged and the folder check
' still runs.
Option Explicit On

Imports System.Reflection

''' <summary>
''' Contains all user and cRM configuration settings and related functions.<para/>
''' Implements <see cref="IDisposable"/>
''' </summary>
Partial Public Class clsSettings
    Implements IDisposable


#Region "Private functions"
    ''' <summary>
    ''' Runs the settings migration and then the user folder check. A step that throws ends the
    ''' migration before the version stamp is written, so the next run starts again from the same
    ''' stored version and repeats the steps before the failure.
    ''' </summary>
    Private Sub InitializeProfile()
        Dim arrSections As String()
        Dim arr, strVon As String
        Dim existingSettingsVersion As Integer
        ' Starts True and is cleared once any User sub-section named FLDR_ is found, so it ends
        ' True only when no folder has its own user settings.
        Dim isExplicitSettingsExisting As Boolean = True
        ' Set only inside the version 0 step and read after every versioned step, to decide
        ' whether the legacy employee fields are converted.
        Dim convEmployeeSettings As Boolean = False

        Try

            ' Runs before the stored version is read, so it always runs, whether or not an upgrade
            ' follows.
            CheckTemplateSettings()

            'include all version update scenarios from here:
            existingSettingsVersion = CInt(Val(GetRegistryValue("General", "SettingsVersion", "0", False)))
            ' Val turns an empty or non-numeric stored value into 0, so unreadable version info
            ' counts as version 0. This cleanup runs only when the stored version is exactly 9 and
            ' is separate from the ascending chain below.
            If existingSettingsVersion = 9 Then

                'v9 to v9
                Try
                    'settings v1,v2,v3 have been stored in user profile, too
                    'loop and delete those keys in user profile...
                    arrSections = GetWinRegistrySubSections("User", "")
                    ' Any exception here, including a missing or empty section list, is swallowed
                    ' by the inner Catch, so the upgrade below still runs.
                    For i As Integer = 0 To arrSections.GetUpperBound(0)
                        ' Only sections with the FLDR_@@_ prefix are removed; ordinary FLDR_
                        ' sections are kept.
                        If arrSections(i).StartsWith("FLDR_@@_") Then
                            DelWinRegistrySection("User", arrSections(i))
                        End If
                    Next
                Catch ex As Exception
                    'ignore error entirely in case there is no such key
                End Try

            End If


            'conditionally peform update...(appends in ascending order!)
            If existingSettingsVersion < SettingsVersion Then


                ' strVon gathers one line per step, joined by vbLf, and is written to the log as a
                ' single warning once the version stamp is saved.
                strVon = "Older version (" & existingSettingsVersion.ToString & ") of settings found - converting:" & vbLf

                ' Version 0 runs only this block; the chain guarded by existingSettingsVersion > 0
                ' is skipped, and the settings are then stamped with the current version.
                If existingSettingsVersion < 1 Then 'v0 to v1

                    strVon &= " - dump modes..." & vbLf
                    ' A dump directory of "-" or empty gives mode "0", anything else gives "1".
                    ' Example: DumpDir_Net = "\\srv\dump" writes DumpMode_Net "1"; DumpDir_Net =
                    ' "-" writes "0" and the next lines then clear the "-" marker.
                    SetRegistryValue("General", "DumpMode_Net",
                                   CStr(IIf(DumpDir_Net = "-" Or DumpDir_Net = "", "0", "1")), False)
                    SetRegistryValue("General", "DumpMode_Local",
                                     CStr(IIf(DumpDir_Local = "-" Or DumpDir_Local = "", "0", "1")), False)
                    If DumpDir_Net = "-" Then DumpDir_Net = ""
                    If DumpDir_Local = "-" Then DumpDir_Local = ""

                    'clean up mail links
                    ConvertOldMailLinks(strVon)

                    strVon &= "Check if to update settings from Connector version 1.x..." & vbLf
                    ' An empty or blank Table_EMP means no employee table is configured yet, so
                    ' the legacy employee fields are converted after all version steps.
                    convEmployeeSettings = (Table_EMP.Trim.Length = 0)

                End If


                ' Steps are not exclusive: a stored version of 3 runs every block from "< 4" up to
                ' the last, each assuming the previous ones have already run.
                If existingSettingsVersion > 0 Then

                    If existingSettingsVersion < 2 Then 'v1 to v2

                        strVon &= "Converting dump path variables..." & vbLf
                        Dim strRegValue As String = String.Empty
                        ' The loop visits the two dump path keys in turn, so one token rewrite
                        ' covers both.
                        For i As Integer = 1 To 2
                            Select Case i
                                Case 1
                                    strRegValue = "DumpDir_Local"
                                Case 2
                                    strRegValue = "DumpDir_Net"
                            End Select
                            arr = Trim(GetRegistryValue("General", strRegValue, "", False))
                            ' The specific double-percent tokens must be replaced before the
                            ' generic "%%" rule, or they would no longer match. Example:
                            ' "D:\%%MITARBNAME%%\%%JAHR%%" becomes "D:\%BENUTZER%\%%JAHR%%" and
                            ' then "D:\%BENUTZER%\%JAHR%".
                            arr = arr.Replace("%%MITARBNAME%%", "%BENUTZER%")
                            arr = arr.Replace("%%MITARBID%%", "%BENUTZERID%")
                            arr = arr.Replace("%%", "%")

                            SetRegistryValue("General", strRegValue, arr, False)
                        Next

                        'rename fax datamodel fields
                        strVon &= "'Renaming fax datamodel field names..." & vbLf
                        ' Get calls take (scope, section, key) while Set calls take (section, key,
                        ' value, scope); keep that order in mind when editing these lines.
                        Dim contactFolders As Dictionary(Of String, String) = GetOLFolders("Contact", "", False)
                        If contactFolders.Count > 0 Then
                            For Each objPair As KeyValuePair(Of String, String) In contactFolders
                                ' A non-blank TELEFAX_P value moves to TELEFAXP and the old key is
                                ' set to an empty string instead of being deleted. The version 6
                                ' step later maps TELEFAXP and TELEFAX_P to different targets, so
                                ' this rename decides where the value ends up.
                                arr = GetWinRegistryValue("User", "FLDR_" & objPair.Key, "TELEFAX_P")
                                If arr.Trim.Length > 0 Then
                                    SetWinRegistryValue("FLDR_" & objPair.Key, "TELEFAXP", arr, "User")
                                    SetWinRegistryValue("FLDR_" & objPair.Key, "TELEFAX_P", "", "User")
                                End If
                            Next
                        End If
                        ' The same rename is applied to the contact template in the Template and
                        ' then the Master scope.
                        arr = GetWinRegistryValue("Template", "TMPL_Contacts", "TELEFAX_P")
                        If arr.Trim.Length > 0 Then
                            SetWinRegistryValue("TMPL_Contacts", "TELEFAXP", arr, "Template")
                            SetWinRegistryValue("TMPL_Contacts", "TELEFAX_P", "", "Template")
                        End If
                        arr = GetWinRegistryValue("Master", "TMPL_Contacts", "TELEFAX_P")
                        If arr.Trim.Length > 0 Then
                            SetWinRegistryValue("TMPL_Contacts", "TELEFAXP", arr, "Master")
                            SetWinRegistryValue("TMPL_Contacts", "TELEFAX_P", "", "Master")
                        End If

                    End If

                    If existingSettingsVersion < 3 Then 'v2 to v3

                        strVon &= "Removing exit buttons from toolbar..." & vbLf
                        ' Each of the three scopes loses the same six Exit_Btn keys of the main
                        ' toolbar.
                        For i As Integer = 1 To 3
                            Dim strSec As String = String.Empty
                            Select Case i
                                Case 1
                                    strSec = "Master"
                                Case 2
                                    strSec = "Template"
                                Case 3
                                    strSec = "User"
                            End Select
                            DelWinRegistryKey(strSec, "MainToolbar", "Exit_Btn_BeginGroup")
                            DelWinRegistryKey(strSec, "MainToolbar", "Exit_Btn_Caption")
                            DelWinRegistryKey(strSec, "MainToolbar", "Exit_Btn_Image")
                            DelWinRegistryKey(strSec, "MainToolbar", "Exit_Btn_ShortCut")
                            DelWinRegistryKey(strSec, "MainToolbar", "Exit_Btn_Style")
                            DelWinRegistryKey(strSec, "MainToolbar", "Exit_Btn_Visible")
                        Next

                    End If

                    If existingSettingsVersion < 4 Then 'v3 to v4
                        strVon &= "Removing old debug flags..." & vbLf
                        ' The Debugging flag is removed from the General section of all three
                        ' scopes.
                        DelWinRegistryKey("Master", "General", "Debugging")
                        DelWinRegistryKey("Template", "General", "Debugging")
                        DelWinRegistryKey("User", "General", "Debugging")
                    End If

                    If existingSettingsVersion < 5 Then 'v4 to v5

                        strVon &= "Converting link sub table flags..." & vbLf
                        Dim strSec As String = String.Empty
                        Dim strTmpl As String = String.Empty
                        Dim blnHasSub As Boolean
                        ' Covers Master and Template, the inbox and sent mail templates, and link
                        ' slots 1 to 10; a slot is converted only if its LinkUsed key exists,
                        ' otherwise its old keys stay as they are.
                        For i As Integer = 1 To 2
                            If i = 1 Then strSec = "Master" Else strSec = "Template"
                            For j As Integer = 1 To 2
                                If j = 1 Then strTmpl = "TMPL_Inbox" Else strTmpl = "TMPL_SentMail"
                                For k As Integer = 1 To 10
                                    If RegistryKeyExists(strSec, strTmpl, "LinkUsed_" & k.ToString) Then
                                        blnHasSub = False
                                        If RegistryKeyExists(strSec, strTmpl, "LinkWithSubTable_" & k.ToString) Then
                                            ' Any nonzero old flag becomes LinkModel "1", a zero
                                            ' or missing flag becomes "0". Example:
                                            ' LinkWithSubTable_4 = "2" gives LinkModel_4 = "1".
                                            blnHasSub = (Val(GetWinRegistryValue(strSec, strTmpl, "LinkWithSubTable_" & k.ToString)) <> 0)
                                        End If
                                        DelWinRegistryKey(strSec, strTmpl, "LinkWithSubTable_" & k.ToString)
                                        SetWinRegistryValue(strTmpl, "LinkModel_" & k.ToString,
                                                            CStr(IIf(blnHasSub, "1", "0")), strSec)
                                    End If
                                Next
                            Next
                        Next
                        strSec = "User"
                        ' The same slot conversion runs in the User scope for every mail folder
                        ' section named FLDR_ plus the folder key.
                        For Each objPair As KeyValuePair(Of String, String) In GetOLFolders("Mail", "", False)
                            strTmpl = "FLDR_" & objPair.Key
                            For k As Integer = 1 To 10
                                If RegistryKeyExists(strSec, strTmpl, "LinkUsed_" & k.ToString) Then
                                    blnHasSub = False
                                    If RegistryKeyExists(strSec, strTmpl, "LinkWithSubTable_" & k.ToString) Then
                                        blnHasSub = (Val(GetWinRegistryValue(strSec, strTmpl, "LinkWithSubTable_" & k.ToString)) <> 0)
                                    End If
                                    DelWinRegistryKey(strSec, strTmpl, "LinkWithSubTable_" & k.ToString)
                                    SetWinRegistryValue(strTmpl, "LinkModel_" & k.ToString,
                                                        CStr(IIf(blnHasSub, "1", "0")), strSec)
                                End If
                            Next

                        Next

                    End If

                    If existingSettingsVersion < 6 Then 'v5 to v6

                        strVon &= "Removing Debug options..." & vbLf
                        DelWinRegistryKey("Master", "Admin", "DeepDebugging")


                        strVon &= "Converting data model settings..." & vbLf
                        ' Each conversion call returns a number that is added to i; any nonzero
                        ' total picks the error message below instead of the success message.
                        Dim i As Integer = 0
                        'comm table
                        i += ConvertDbModelEntry_Comm("Table", "Table_KOMMUNIKATION")
                        i += ConvertDbModelEntry_Comm("SID_APPOINTMENT,SID_MAILS,SID_TASK", "KOMM_SID")
                        i += ConvertDbModelEntry_Comm("StartDate,Received", "KOMM_Beginn")
                        i += ConvertDbModelEntry_Comm("StartTime", "KOMM_BeginnStd")
                        i += ConvertDbModelEntry_Comm("EndDate", "KOMM_Ende")
                        i += ConvertDbModelEntry_Comm("EndTime", "KOMM_EndeStd")
                        i += ConvertDbModelEntry_Comm("Subject", "KOMM_Betreff")
                        i += ConvertDbModelEntry_Comm("StartDate2", "KOMM_Beginn2")
                        i += ConvertDbModelEntry_Comm("Creation", "KOMM_Erstellt")
                        i += ConvertDbModelEntry_Comm("ComplDate", "KOMM_Fertig")
                        i += ConvertDbModelEntry_Comm("SolverName", "KOMM_ErledigtVon")
                        i += ConvertDbModelEntry_Comm("Body", "KOMM_Bemerkung")
                        i += ConvertDbModelEntry_Comm("Type", "KOMM_Typ")
                        i += ConvertDbModelEntry_Comm("Direction", "KOMM_Dir")
                        i += ConvertDbModelEntry_Comm("Prio", "KOMM_Prio")
                        i += ConvertDbModelEntry_Comm("State", "KOMM_Status")
                        i += ConvertDbModelEntry_Comm("Category", "KOMM_Kategorie")
                        i += ConvertDbModelEntry_Comm("ReqAttendees", "KOMM_Tn_Erf")
                        i += ConvertDbModelEntry_Comm("OptAttendees", "KOMM_Tn_Opt")
                        i += ConvertDbModelEntry_Comm("DumpPath", "KOMM_Pfad")
                        i += ConvertDbModelEntry_Comm("DumpField", "KOMM_BLOB")
                        i += ConvertDbModelEntry_Comm("DumpName", "KOMM_Datei")
                        i += ConvertDbModelEntry_Comm("RECID_ADRESSE", "KOMM_SID_Firma")
                        i += ConvertDbModelEntry_Comm("RECID_PERSON,RECID_PERSONEN", "KOMM_SID_Pers")
                        i += ConvertDbModelEntry_Comm("RECID_MITARBEITER", "KOMM_REL_Emp")
                        i += ConvertDbModelEntry_Comm("RECID_DELEGATE", "KOMM_REL_Deleg")
                        i += ConvertDbModelEntry_Comm("Created", "KOMM_ErfDat")
                        i += ConvertDbModelEntry_Comm("Creator", "KOMM_ErfUser")
                        i += ConvertDbModelEntry_Comm("Edited", "KOMM_LastDat")
                        i += ConvertDbModelEntry_Comm("Editor", "KOMM_LastUser")

                        'pers table
                        i += ConvertDbModelEntry_Pers("TableP", "Table_PERSONEN")
                        i += ConvertDbModelEntry_Pers("SID_PERSON,SID_PERSONEN", "PERS_SID")
                        i += ConvertDbModelEntry_Pers("ANREDE,P_INFO_1", "PERS_Anrede")
                        i += ConvertDbModelEntry_Pers("TITEL,P_INFO_2", "PERS_Titel")
                        i += ConvertDbModelEntry_Pers("VORNAME,P_INFO_3", "PERS_Vorname")
                        i += ConvertDbModelEntry_Pers("NAME,P_INFO_4", "PERS_Name")
                        i += ConvertDbModelEntry_Pers("ANREDEBRF", "PERS_Briefanrede")
                        i += ConvertDbModelEntry_Pers("GRAD", "PERS_Grad")
                        i += ConvertDbModelEntry_Pers("FUNKTION,P_INFO_5", "PERS_Position")
                        i += ConvertDbModelEntry_Pers("ABTEILUNG,P_INFO_6", "PERS_Abteilung")
                        i += ConvertDbModelEntry_Pers("GEBURTSTAG", "PERS_Geburtstag")
                        i += ConvertDbModelEntry_Pers("SPRACHE", "PERS_Sprache")
                        i += ConvertDbModelEntry_Pers("FOTO", "PERS_Foto")
                        i += ConvertDbModelEntry_Pers("BEMERKUNG_P", "PERS_Bemerkung")
                        i += ConvertDbModelEntry_Pers("MOBIL", "PERS_Mobil")
                        i += ConvertDbModelEntry_Pers("TELEFON_P", "PERS_Telefon")
                        i += ConvertDbModelEntry_Pers("TELEFAX_P", "PERS_Telefax")
                        i += ConvertDbModelEntry_Pers("EMAIL_P,P_MAIL", "PERS_Mail")
                        i += ConvertDbModelEntry_Pers("STRASSE_P", "PERS_PRIV_Strasse")
                        i += ConvertDbModelEntry_Pers("POSTFACH_P", "PERS_PRIV_Postfach")
                        i += ConvertDbModelEntry_Pers("PLZZ_P", "PERS_PRIV_PLZ")
                        i += ConvertDbModelEntry_Pers("ORT_P", "PERS_PRIV_Ort")
                        i += ConvertDbModelEntry_Pers("LAND_P", "PERS_PRIV_Land")
                        i += ConvertDbModelEntry_Pers("TELEFONP", "PERS_PRIV_Telefon")
                        i += ConvertDbModelEntry_Pers("TELEFAXP", "PERS_PRIV_Telefax")
                        i += ConvertDbModelEntry_Pers("INTERNET_P", "PERS_PRIV_Web")
                        i += ConvertDbModelEntry_Pers("Created_P", "PERS_ErfDat")
                        i += ConvertDbModelEntry_Pers("Creator_P", "PERS_ErfUser")
                        i += ConvertDbModelEntry_Pers("Edited_P", "PERS_LastDat")
                        i += ConvertDbModelEntry_Pers("Editor_P", "PERS_LastUser")
                        i += ConvertDbModelEntry_Pers("RECID_ADRESSEN,P_RECID_ADRESSEN", "PERS_SID_Firma")
                        i += ConvertDbModelEntry_Pers("RECID_MITARBEITER_P", "PERS_REL_Emp")

                        'orga/comp table
                        i += ConvertDbModelEntry_Comp("TableA", "Table_FIRMEN")
                        i += ConvertDbModelEntry_Comp("SID_ADRESSEN", "FIRM_SID")
                        i += ConvertDbModelEntry_Comp("FIRMA,A_INFO_1", "FIRM_Firma1")
                        i += ConvertDbModelEntry_Comp("FIRMA2,A_INFO_2", "FIRM_Firma2")
                        i += ConvertDbModelEntry_Comp("FIRMA3,A_INFO_3", "FIRM_Firma3")
                        i += ConvertDbModelEntry_Comp("STRASSE_A,A_INFO_6", "FIRM_Strasse")
                        i += ConvertDbModelEntry_Comp("POSTFACH_A", "FIRM_Postfach")
                        i += ConvertDbModelEntry_Comp("PLZZ_A,A_INFO_4", "FIRM_PLZ")
                        i += ConvertDbModelEntry_Comp("ORT_A,A_INFO_5", "FIRM_Ort")
                        i += ConvertDbModelEntry_Comp("LAND_A", "FIRM_Land")
                        i += ConvertDbModelEntry_Comp("TELEFON_A", "FIRM_Telefon1")
                        i += ConvertDbModelEntry_Comp("TELEFON2_A", "FIRM_Telefon2")
                        i += ConvertDbModelEntry_Comp("TELEFAX_A", "FIRM_Telefax1")
                        i += ConvertDbModelEntry_Comp("EMAIL_A,A_MAIL", "FIRM_Mail")
                        i += ConvertDbModelEntry_Comp("INTERNET_A", "FIRM_Web")
                        i += ConvertDbModelEntry_Comp("BEMERKUNG_A", "FIRM_Bemerkung")
                        i += ConvertDbModelEntry_Comp("Created_A", "FIRM_ErfDat")
                        i += ConvertDbModelEntry_Comp("Creator_A", "FIRM_ErfUser")
                        i += ConvertDbModelEntry_Comp("Edited_A", "FIRM_LastDat")
                        i += ConvertDbModelEntry_Comp("Editor_A", "FIRM_LastUser")
                        i += ConvertDbModelEntry_Comp("RECID_MITARBEITER_A", "FIRM_REL_Emp")

                        ' For link slots 1 to 10 the slot number is appended to both the old and
                        ' the new key names. Example: for j = 3, "LinkTblMain_3" is paired with
                        ' "LINK_Main_Table3".
                        For j As Integer = 1 To 10
                            Dim s As String = j.ToString

                            i += ConvertDbModelEntry_Comp("LinkFldMail_RECID_" & s & ",LinkFldMail_zRECID_" & s, "KOMM_SID_Link" & s)

                            i += ConvertDbModelEntry_Comp("LinkName_p_" & s, "LINK_Name_Plural" & s)
                            i += ConvertDbModelEntry_Comp("LinkName_s_" & s, "LINK_Name_Singular" & s)

                            i += ConvertDbModelEntry_Comp("LinkPattern_" & s, "LINK_Pattern" & s)
                            i += ConvertDbModelEntry_Comp("LinkModel_" & s, "LINK_Model" & s)

                            i += ConvertDbModelEntry_Comp("LinkTblMain_" & s, "LINK_Main_Table" & s)
                            i += ConvertDbModelEntry_Comp("LinkFldMain_SID_" & s, "LINK_Main_ID" & s)
                            i += ConvertDbModelEntry_Comp("LinkFldMain_Name_" & s, "LINK_Identifier" & s)
                            i += ConvertDbModelEntry_Comp("LinkFldMain_Info_" & s, "LINK_Info1" & s)

                            i += ConvertDbModelEntry_Comp("LinkFld_OrgSID_" & s, "LINK_FIRMID" & s)
                            i += ConvertDbModelEntry_Comp("LinkFld_PersSID_" & s, "LINK_PERSID" & s)

                            i += ConvertDbModelEntry_Comp("LinkTblSub_" & s, "LINK_Sub_Table" & s)
                            i += ConvertDbModelEntry_Comp("LinkFldSub_SID_" & s, "LINK_Sub_ID" & s)
                            i += ConvertDbModelEntry_Comp("LinkFldSub_MainSID_" & s, "LINK_Sub_MAINID" & s)

                            ' These per-slot keys have no new counterpart and are only removed;
                            ' their results are not added to i.
                            RemoveDbModelEntry_Pers("LinkUsed_" & s)
                            RemoveDbModelEntry_Pers("LinkMode_" & s)
                            RemoveDbModelEntry_Pers("WatchTable_" & s)
                        Next

                        ' Runs after the conversions above have filled both fields: if the person
                        ' table has no company reference field, the one from the communication
                        ' table is reused.
                        If PERS_SID_Firma.Length = 0 AndAlso KOMM_SID_Firma.Length > 0 Then PERS_SID_Firma = KOMM_SID_Firma

                        'this was erroneously stored in template as well as user settings, so move up to master and delete below:
                        arr = GetRegistryValue("General", "cRM_Modeltype_TypDir", "relational", False)
                        SetRegistryValue("General", "cRM_Modeltype_TypDir", arr, False)
                        DelWinRegistryKey("Master", "General", "cRM_Modeltype_TypDir")
                        DelWinRegistryKey("Template", "General", "cRM_Modeltype_TypDir")
                        DelWinRegistryKey("User", "General", "cRM_Modeltype_TypDir")

                        'single general settings to move up from master to general reg
                        arr = "MailView,ApptView,TaskView,CompanyView,PersonView,LocalProject,LocalUser,NetworkProject,NetworkUser"
                        i += ConvertStandardEntry("cRM", arr)
                        arr = "AllowedModes,DebugLevel,DebugLog_AutoUpdate,DebugLog_UpdateInterval,DebugLogPath,DumpDir_Local,DumpDir_Net,DumpMode_Local,DumpMode_Net,LastCheck_Local,LastCheck_Net,LastMode,MaxEventRepeats,Mode_AutoSwitch,PicDir_Local,PicDir_Net,SettingsVersion,WatchInterval"
                        i += ConvertStandardEntry("General", arr)

                        ' These section deletions come after every conversion call of this step;
                        ' moving them earlier would remove sections before those calls run.
                        DelWinRegistrySection("Master", "Database")
                        DelWinRegistrySection("Master", "Forms")
                        DelWinRegistrySection("Master", "MainToolbar")
                        DelWinRegistrySection("Master", "Splitter")
                        DelWinRegistrySection("Master", "TMPL_Calendar")
                        DelWinRegistrySection("Master", "TMPL_Contacts")
                        DelWinRegistrySection("Master", "TMPL_Inbox")
                        DelWinRegistrySection("Master", "TMPL_SentMail")
                        DelWinRegistrySection("Master", "TMPL_Tasks")
                        DelWinRegistrySection("Master", "UseLocalProject")
                        DelWinRegistrySection("Master", "UseNetProject")

                        DelWinRegistrySection("Template", "Database")
                        DelWinRegistrySection("Template", "Forms")
                        DelWinRegistrySection("Template", "MainToolbar")
                        DelWinRegistrySection("Template", "Splitter")
                        DelWinRegistrySection("Template", "UseLocalProject")
                        DelWinRegistrySection("Template", "UseNetProject")

                        DelWinRegistryKey("User", "cRM", "UseLocalProject")
                        DelWinRegistryKey("User", "cRM", "UseNetProject")

                        ' Whatever the result of the conversion, the options are flagged invalid
                        ' and the connector is set inactive. Only the wording of the notice
                        ' depends on i.
                        bolInvalidOptions = True
                        LastMode = clsConnector.ConnectorMode.InActive
                        If i > 0 Then
                            ' With an active language the notice comes from the culture strings;
                            ' otherwise the built-in German text is used.
                            If ActiveLanguage.Length > 0 Then
                                strInvalidOptionsInfo = GetCultureString("000516")
                            Else
                                strInvalidOptionsInfo = "Bei der Übernahme der bisherigen Einstellungen sind Fehler aufgetreten - der cRM Connector Outlook wurde aus Sicherheitsgründen deaktiviert. Bitte korrigieren und ergänzen Sie zunächst die Einstellungen, bevor Sie den Connector reaktivieren."
                            End If
                        Else
                            If ActiveLanguage.Length > 0 Then
                                strInvalidOptionsInfo = GetCultureString("000517")
                            Else
                                strInvalidOptionsInfo = "Die bisherigen Einstellungen wurden übernommen und der cRM Connector Outlook aus Sicherheitsgründen deaktiviert. Bitte ergänzen Sie zunächst die fehlenden Einstellungen, bevor Sie den Connector reaktivieren."
                            End If
                        End If

                    End If

                    ' This report line sits outside the version 7 check, so it is added on every
                    ' upgrade from a version above 0.
                    strVon &= "Setting MeetingSupport option..." & vbLf
                    If existingSettingsVersion < 7 Then 'v6 to v7
                        ' Meeting support is switched on when either attendee field, required or
                        ' optional, is configured.
                        If KOMM_Tn_Erf.Length > 0 OrElse
                            KOMM_Tn_Opt.Length > 0 Then

                            MeetingSupport = 1
                        End If
                    End If

                    If existingSettingsVersion < 8 Then 'v7 to v8, enhancing optional settings

                        strVon &= "Converting relational categories settings..." & vbLf
                        ' The old on/off flag becomes a model number: any nonzero value gives "1",
                        ' zero or missing gives "0". The old key is then deleted from all three
                        ' scopes.
                        If Val(GetRegistryValue("Database", "MultipleCategories", "0", False)) <> 0 Then
                            SetRegistryValue("Database", "CategoryModel", "1", False)
                        Else
                            SetRegistryValue("Database", "CategoryModel", "0", False)
                        End If
                        DelWinRegistryKey("Master", "Database", "MultipleCategories")
                        DelWinRegistryKey("Template", "Database", "MultipleCategories")
                        DelWinRegistryKey("User", "Database", "MultipleCategories")

                        If Val(GetRegistryValue("Database", "MultipleMailAddresses", "0", False)) <> 0 Then
                            SetRegistryValue("Database", "MailAddressModel", "1", False)
                        Else
                            SetRegistryValue("Database", "MailAddressModel", "0", False)
                        End If
                        DelWinRegistryKey("Master", "Database", "MultipleMailAddresses")
                        DelWinRegistryKey("Template", "Database", "MultipleMailAddresses")
                        DelWinRegistryKey("User", "Database", "MultipleMailAddresses")

                        Dim typ As String = GetRegistryValue("General", "cRM_Modeltype_TypDir", "relational", False)
                        ' Only the exact, case-sensitive value "Comboboxen" selects TypDirModel
                        ' "1"; any other value, including the passed "relational" fallback, gives
                        ' "0".
                        If typ = "Comboboxen" Then
                            SetRegistryValue("Database", "TypDirModel", "1", False)
                        Else
                            SetRegistryValue("Database", "TypDirModel", "0", False)
                        End If
                        DelWinRegistryKey("Master", "Database", "cRM_Modeltype_TypDir")
                        DelWinRegistryKey("Template", "Database", "cRM_Modeltype_TypDir")
                        DelWinRegistryKey("User", "Database", "cRM_Modeltype_TypDir")

                        For i As Integer = 1 To 10
                            ' Text link models are compared in lower case and replaced by numbers:
                            ' "direkt" gives "0" and "über zuordnungstabelle" gives "1". Any other
                            ' value, such as an already numeric "1", is left as it is.
                            Dim hlp As String = GetRegistryValue("Database", "LINK_Model" & i.ToString, "Direkt", False).ToLower
                            If hlp = "direkt" Then
                                SetRegistryValue("Database", "LINK_Model" & i.ToString, "0", False)
                            ElseIf hlp = "über zuordnungstabelle" Then
                                SetRegistryValue("Database", "LINK_Model" & i.ToString, "1", False)
                            End If
                        Next

                    End If

                    If existingSettingsVersion < 9 Then 'v8 to v9, introducing relational employee data model

                        strVon &= "Reconfiguring dump path variables depending on current culture..." & vbLf
                        ' The two dump directory properties are copied out, rewritten and stored
                        ' back; an empty path is skipped and keeps its value.
                        For i As Integer = 1 To 2
                            Dim hlp As String = String.Empty
                            Select Case i
                                Case 1
                                    hlp = DumpDir_Local
                                Case 2
                                    hlp = DumpDir_Net
                            End Select

                            If hlp.Length > 0 Then
                                ' Each German placeholder is replaced by the culture string of the
                                ' active language, wrapped in percent signs. Some pairs share one
                                ' target: %ORGNAME% and %FIRMNAME%, %ORGID% and %FIRMID%, %KW% and
                                ' %WOCHE%.
                                hlp = hlp.Replace("%BENUTZERID%", "%" & GetCultureString("001045") & "%")
                                hlp = hlp.Replace("%BENUTZER%", "%" & GetCultureString("001046") & "%")
                                hlp = hlp.Replace("%PERSNAME%", "%" & GetCultureString("001047") & "%")
                                hlp = hlp.Replace("%PERSID%", "%" & GetCultureString("001048") & "%")
                                hlp = hlp.Replace("%ORGNAME%", "%" & GetCultureString("001049") & "%")
                                hlp = hlp.Replace("%FIRMNAME%", "%" & GetCultureString("001049") & "%")
                                hlp = hlp.Replace("%ORGID%", "%" & GetCultureString("001050") & "%")
                                hlp = hlp.Replace("%FIRMID%", "%" & GetCultureString("001050") & "%")
                                hlp = hlp.Replace("%TAG%", "%" & GetCultureString("001051") & "%")
                                hlp = hlp.Replace("%KW%", "%" & GetCultureString("001052") & "%")
                                hlp = hlp.Replace("%WOCHE%", "%" & GetCultureString("001052") & "%")
                                hlp = hlp.Replace("%MONAT%", "%" & GetCultureString("001053") & "%")
                                hlp = hlp.Replace("%JAHR%", "%" & GetCultureString("001054") & "%")
                                ' This placeholder is replaced without surrounding percent signs,
                                ' unlike the others.
                                hlp = hlp.Replace("%EIGENEDATEIEN%", GetCultureString("001055"))
                                ' These patterns match only the suffix part of a placeholder that
                                ' follows ">_", so the prefix before it is kept.
                                hlp = hlp.Replace(">_NAME%", ">_" & GetCultureString("001057") & "%")
                                hlp = hlp.Replace(">_ID%", ">_" & GetCultureString("001058") & "%")
                                Select Case i
                                    Case 1
                                        DumpDir_Local = hlp
                                    Case 2
                                        DumpDir_Net = hlp
                                End Select
                            End If
                        Next

                    End If

                    If existingSettingsVersion < 10 Then 'v9 to v10, removing old toolbar settings

                        strVon &= "Removing old toolbar settings..." & vbLf
                        ' The whole main toolbar section is removed from all three scopes.
                        DelWinRegistrySection("User", "MainToolbar")
                        DelWinRegistrySection("Template", "MainToolbar")
                        DelWinRegistrySection("Master", "MainToolbar")

                    End If

                    If existingSettingsVersion < 11 Then 'v10 to v11, removing old data model

                        strVon &= "Removing obsolete data model fields..." & vbLf
                        ' Only the User scope copy of this data model key is removed; the version
                        ' 6 step wrote it from the old Creation entry.
                        DelWinRegistryKey("User", "Database", "KOMM_Erstellt")

                    End If

                    ' Inside the outer upgrade block this condition always holds, so these four
                    ' User sections are removed on every upgrade from a version above 0.
                    If existingSettingsVersion < SettingsVersion Then 'vX to vY, removing old debug settings
                        strVon &= "Removing all debug options..." & vbLf
                        DelWinRegistrySection("User", "DebugLevel")
                        DelWinRegistrySection("User", "DebugLog_AutoUpdate")
                        DelWinRegistrySection("User", "DebugLog_UpdateInterval")
                        DelWinRegistrySection("User", "DebugLogPath")
                    End If


                End If


                'legacy employee settings from Connector version 1.x
                If convEmployeeSettings Then

                    ConvertDbModelEntry_Comp("TableE", "Table_EMP")
                    ConvertDbModelEntry_Comp("SID_MITARBEITER", "EMP_SID")
                    ConvertDbModelEntry_Comp("CRMUSER", "EMP_UserName")
                    ConvertDbModelEntry_Comp("E_MAIL", "EMP_Mail")
                    ConvertDbModelEntry_Comp("E_INFO_1", "EMP_Anrede")
                    ConvertDbModelEntry_Comp("E_INFO_2", "EMP_Titel")
                    ConvertDbModelEntry_Comp("E_INFO_3", "EMP_Vorname")
                    ConvertDbModelEntry_Comp("E_INFO_4", "EMP_Name")
                    ConvertDbModelEntry_Comp("E_INFO_5", "EMP_Funktion")
                    ConvertDbModelEntry_Comp("E_INFO_6", "EMP_Grad")

                End If

                ' Stamping the version after all steps makes each step run once; if an earlier
                ' step throws, this line is skipped and the steps run again on the next start.
                SetRegistryValue("General", "SettingsVersion", SettingsVersion.ToString, False)
                objLogger.Write(strVon, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_WARNING_MSG, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            End If

        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        ' Runs whether or not the migration above succeeded or threw.
        Try
            'make required initializations and checks
            objLogger.Write("Checking for explicit user settings...", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFORMATION_MSG, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            'check if any user folder has explicitly been enabled
            arrSections = GetWinRegistrySubSections("User", "")
            ' A missing or empty section list leaves the flag True, so folder settings are then
            ' created from the template.
            If Not arrSections Is Nothing AndAlso arrSections.Length > 0 Then
                For i As Integer = 0 To arrSections.GetUpperBound(0)
                    If arrSections(i).StartsWith("FLDR_") Then
                        isExplicitSettingsExisting = False
                        Exit For
                    End If
                Next
            End If

            ' Called only when no User sub-section starts with FLDR_, so an existing per-folder
            ' configuration is never overwritten from the template; the flag is always True at
            ' this call.
            If isExplicitSettingsExisting Then CreateUserFoldersFromTemplate(isExplicitSettingsExisting)

            objLogger.Write("Initialization complete", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFORMATION_MSG, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

    End Sub


#End Region

End Class
