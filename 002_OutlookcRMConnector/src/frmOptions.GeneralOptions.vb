Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinGrid
Imports UNI_Logger

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "옵션창 생성"

#Region "옵션창 - 노드들에 대한 옵션 로드"

    ''' <summary>
    ''' 일반 옵션
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Load_GeneralOptions()

        ' The grid is built in three stages. First come the value lists. Then, with editable
        ' settings and a database configuration, field lists are read from the schema. Last, one
        ' row per setting is added. The flag variables below are reused for many unrelated rows,
        ' and each row takes the value from the nearest assignment above it, so moving a row can
        ' change its flag.
        Dim bolDirection_isEnabled As Boolean = False
        ' Starts False and is set only inside the editable branch. It first follows CategoryModel
        ' = 0 for the category and association table rows, then CategoryModel = 1 for
        ' KOMM_Kategorie, then CategoryModel <> 1 for KOMM_LASTKAT. Its value at any row depends
        ' on which of these three assignments came last.
        Dim bolCategories_isEnabled As Boolean = False
        ' Serves three groups in turn: the CreateMailView action row, the mail address table rows
        ' and the country rows. Each group assigns it right before its rows, so no group inherits
        ' the value left by the group before it.
        Dim bolMailAddress_isEnabled As Boolean = False
        ' Read by two person rows only: PERS_Kategorie, where it follows CategoryModel = 0, and
        ' PERS_LASTKAT, where it follows CategoryModel <> 1. A False value for the second also
        ' triggers the logging block that writes out the person field list.
        Dim bolPersons_isEnabled As Boolean = False
        ' Read by FIRM_Kategorie, which gets CategoryModel = 1, and by FIRM_LASTKAT, which gets
        ' CategoryModel <> 1. Whatever the stored model, these two firm rows receive opposite
        ' values.
        Dim bolFirms_isEnabled As Boolean = False

        ' Feeds two rows taken from different settings. Auto_MailAssignmentPanel gets the inverse
        ' of Use_MailAssignmentPanel, and WinTopMost_IncludeOLMain gets WinTopMost_Off as it
        ' stands. The second assignment overwrites the first, so the order of these rows and
        ' assignments has to stay as it is.
        Dim bolMailAddressView_isEnabled As Boolean = False

        ' The Try covers the value lists, every schema read and every row. A failure at any point,
        ' including inside Fill_TableList, Fill_FieldList or FillValues, ends the method at the
        ' Catch below, and none of the rows reaches the grid.
        Try
            ' These value lists are created fresh on every call. vlDbTables and the field, view
            ' and link lists are declared outside this method and keep their entries between
            ' loads.
            Dim vlLanguage As New Infragistics.Win.ValueList
            ' Filled with keys 0, 1 and 2 on every load, but only the MeetingSupport row refers to
            ' it, and that row exists only with editable settings. The communication section later
            ' tests MeetingSupport = 0, the first key of this list, for its two participant rows.
            Dim vlMeetingsView As New Infragistics.Win.ValueList
            Dim vlOptionCat As New Infragistics.Win.ValueList
            ' Backs the CRX_Extension row. Key and caption are the same text, so the row stores
            ' the extension itself, and the row default "crx" is the first key.
            Dim vlFileType_REL As New Infragistics.Win.ValueList
            '>> MailAddressView
            Dim vlMailOption As New Infragistics.Win.ValueList
            '<< MailAddressView
            Dim vlAccessRight As New Infragistics.Win.ValueList
            ' Backs the cRM_Modeltype_TypDir row. The value chosen there is read back from
            ' TypDirModel later in this method, where 1 sets the flag for the Type_ID and DIR_ID
            ' rows.
            Dim vlDirectionModel As New Infragistics.Win.ValueList
            ' Backs the CategoryModel row. Rows further down compare CategoryModel with 0, with 1
            ' and with <> 1, so the key chosen here decides which category rows of the category,
            ' person, firm and communication sections get a True flag.
            Dim vlCategoryModel As New Infragistics.Win.ValueList
            ' Backs the MailAddressModel row. Model 0, its first key, gives a True flag to the
            ' four mail address table rows; model 1 gives them False.
            Dim vlMailAddressModel As New Infragistics.Win.ValueList
            ' Shared by all ten LINK_Model rows. Its keys 0 and 1 match the two cases of the
            ' Select Case in the link loop that chooses the table for vlLinkIDFields.
            Dim vlLinkModel As New Infragistics.Win.ValueList

            'Abrufen der verfügbaren Sprachen und eintragen in das ValueList vlLanguage
            vlLanguage.ValueListItems.Add(0, modLanguage.GetCultureString("000602"))        'english
            vlLanguage.ValueListItems.Add(1, modLanguage.GetCultureString("000603"))        'german
            vlLanguage.ValueListItems.Add(2, modLanguage.GetCultureString("000604"))        'turkish

            ' Languages found by modLanguage are added after the three fixed entries 0, 1 and 2.
            ' When none are found, the list holds just those three.
            Dim availableLanguages As List(Of modLanguage.CultureEntry) = modLanguage.GetAvailableLanguages()

            If availableLanguages.Count > 0 Then
                For Each altcultureEntry As modLanguage.CultureEntry In availableLanguages
                    ' Each entry contributes its Key as the stored value and its Name as the
                    ' caption, in the order the list returns them.
                    vlLanguage.ValueListItems.Add(altcultureEntry.Key, altcultureEntry.Name)
                Next
            End If

            ' The three keys are fixed and only the captions come from the language table. A
            ' stored MeetingSupport of 0, 1 or 2 therefore keeps its meaning whichever interface
            ' language is active.
            With vlMeetingsView
                .ValueListItems.Add(0, modLanguage.GetCultureString("000605"))        'immer
                .ValueListItems.Add(1, modLanguage.GetCultureString("000606"))        'gar nicht
                .ValueListItems.Add(2, modLanguage.GetCultureString("000607"))        'Auswahl
            End With

            With vlOptionCat
                ' Key and caption are the same character pair, because the stored value is the
                ' start and stop character concatenated (see DisplayContactName_StartStopChars).
                .ValueListItems.Add("[]", "[]")
                .ValueListItems.Add("{}", "{}")
                .ValueListItems.Add("<>", "<>")
            End With

            With vlFileType_REL
                .ValueListItems.Add("crx", "crx")
                .ValueListItems.Add("crmshare", "crmshare")
            End With

            ' The wait dialog is optional, and every update is guarded so the method also runs
            ' without it. Progress only rises: 4 to 8 for the value lists, 10 to 70 for the
            ' tables, 72 to 90 for the links, then 95, 97 and 98. With read-only settings it jumps
            ' from 4 straight to 95, and without a database configuration from 8 to 95.
            If dlgWaitForOpts IsNot Nothing Then
                dlgWaitForOpts.Percent = 4
            End If

            ' Only editable settings get the database-backed value and field lists. Otherwise the
            ' lists below stay empty and only the general rows are built.
            If objConnector.Settings.SettingsEditable = True Then

                '>> MailAddressView
                With vlMailOption
                    .ValueListItems.Add(0, modLanguage.GetCultureString("000608"))
                    .ValueListItems.Add(1, modLanguage.GetCultureString("000609"))
                End With
                '<< MailAddressView

                With vlAccessRight
                    ' Keys start at 1, not 0. The Db_RightsFunction row that uses this list is
                    ' added only while the setting is above enumRightsFunction.disabled, a value
                    ' that the procedure check further down may raise or force.
                    .ValueListItems.Add(1, modLanguage.GetCultureString("001112"))         'Funktion
                    .ValueListItems.Add(2, modLanguage.GetCultureString("001111"))         'Transaktion
                    .ValueListItems.Add(3, modLanguage.GetCultureString("001115"))         'Schaltung
                End With

                If dlgWaitForOpts IsNot Nothing Then
                    dlgWaitForOpts.Percent = 5
                End If

                ' The two captions appear in the opposite key order from vlMailOption, so the same
                ' caption stands for key 0 in one list and key 1 in the other.
                With vlDirectionModel
                    .ValueListItems.Add(0, modLanguage.GetCultureString("000609"))
                    .ValueListItems.Add(1, modLanguage.GetCultureString("000608"))
                End With

                If dlgWaitForOpts IsNot Nothing Then
                    dlgWaitForOpts.Percent = 6
                End If

                ' Keys 0 and 1 are the two category models that the category, association, person,
                ' firm and communication rows test later in this method.
                With vlCategoryModel
                    .ValueListItems.Add(0, modLanguage.GetCultureString("000610"))
                    .ValueListItems.Add(1, modLanguage.GetCultureString("000608"))
                End With

                If dlgWaitForOpts IsNot Nothing Then
                    dlgWaitForOpts.Percent = 7
                End If

                ' Key 0 gives the four mail address table rows a True flag and key 1 gives them
                ' False, through the comparison with 0 made just before those rows.
                With vlMailAddressModel
                    .ValueListItems.Add(0, modLanguage.GetCultureString("000057")) '] = separates Feld
                    .ValueListItems.Add(1, modLanguage.GetCultureString("000091")) '] = Feld "email" in zusammengesetzem Feldinhalt
                End With
                ' The captions here are fixed strings instead of GetCultureString results, so this
                ' list shows the same text in every interface language. Key 0 makes the link loop
                ' read the ID field list from the main table, key 1 from the sub table.
                vlLinkModel.ValueListItems.Add(0, "Direkt")
                vlLinkModel.ValueListItems.Add(1, "über Zuordnungstabelle")

                If dlgWaitForOpts IsNot Nothing Then
                    dlgWaitForOpts.Percent = 8
                End If

                ' Reading the schema needs a database configuration. Without one, the table and
                ' field dropdowns are left as they are, but their rows are still added further
                ' down.
                If objDb_Config IsNot Nothing Then

                    ' vlDbTables is declared outside this method and is filled only while it is
                    ' empty. Later loads reuse it instead of reading the table list again.
                    If vlDbTables.ValueListItems.Count = 0 Then
                        'Details zu Dateneinstellungen abrufen.
                        Fill_TableList()
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 10
                    End If

                    'Typ Model 0, 1
                    Dim strTable_TYP As String = objConnector.Settings.Table_TYP
                    ' A field or value list is filled only when its table name is set. With an
                    ' empty name the list keeps whatever it already holds. The same rule applies
                    ' to every table below.
                    If strTable_TYP.Length > 0 Then
                        ' Fill_FieldList receives the table name and the target list, whereas
                        ' FillValues receives a fixed key ("Type") and no table name. Both run
                        ' only while Table_TYP is set, so vlTypes stays as it was when the type
                        ' table is empty.
                        Call Fill_FieldList(strTable_TYP, vlTypFields)
                        Call FillValues("Type", vlTypes)
                    End If

                    ' After each table the percentage rises by 5: 15 after the type table, 20
                    ' after direction, and so on up to 65 after the firm table. The communication
                    ' table and the two distribution list tables share the final step to 70.
                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 15
                    End If

                    'Direction Model 0, 1
                    Dim strTable_DIRECTION As String = objConnector.Settings.Table_DIRECTION
                    If strTable_DIRECTION.Length > 0 Then
                        ' The direction table also fills vlDirections through FillValues with the
                        ' key "Direction". That list backs the three direction display rows in the
                        ' direction section.
                        Call Fill_FieldList(strTable_DIRECTION, vlDirFields)
                        Call FillValues("Direction", vlDirections)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 20
                    End If

                    'Category Model 0, 1
                    Dim strTable_Categories As String = objConnector.Settings.Table_Categories
                    If strTable_Categories.Length > 0 Then
                        ' The category table gets only a field list. No value list is read for it,
                        ' unlike the type, direction, priority and status tables.
                        Call Fill_FieldList(strTable_Categories, vlCatFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 25
                    End If

                    'CategoryAssoc Model 0, 1
                    Dim strTable_CategoryAss As String = objConnector.Settings.Table_CategoryAss
                    If strTable_CategoryAss.Length > 0 Then
                        ' vlCatAssFields backs all nine association rows: the SID row, the four
                        ' RECID rows and the four audit rows.
                        Call Fill_FieldList(strTable_CategoryAss, vlCatAssFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 30
                    End If

                    Dim strTable_Country As String = objConnector.Settings.Table_LAND
                    If strTable_Country.Length > 0 Then
                        ' vlCountryFields backs only the two country field rows, which pass a
                        ' constant False flag.
                        Call Fill_FieldList(strTable_Country, vlCountryFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 35
                    End If

                    Dim strTable_EMP As String = objConnector.Settings.Table_EMP
                    If strTable_EMP.Length > 0 Then
                        ' vlEmpFields backs the nine employee field rows that follow Table_EMP in
                        ' the employee section.
                        Call Fill_FieldList(strTable_EMP, vlEmpFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 40
                    End If

                    Dim strTable_MailAddr As String = objConnector.Settings.Table_MAILADDRESSES
                    If strTable_MailAddr.Length > 0 Then
                        ' vlMailAddrFields backs the three MAILADDRESSES_* source rows of the mail
                        ' address section.
                        Call Fill_FieldList(strTable_MailAddr, vlMailAddrFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 45
                    End If

                    Dim strTable_PRIO As String = objConnector.Settings.Table_PRIO
                    If strTable_PRIO.Length > 0 Then
                        Call Fill_FieldList(strTable_PRIO, vlPrioFields)
                        ' The priority values come from FillValues with the key "Priority". They
                        ' fill vlPrios for the Prio_Low, Prio_Normal and Prio_High rows.
                        Call FillValues("Priority", vlPrios)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 50
                    End If

                    Dim strTable_STATUS As String = objConnector.Settings.Table_STATUS
                    If strTable_STATUS.Length > 0 Then
                        Call Fill_FieldList(strTable_STATUS, vlStateFields)
                        ' FillValues is called with the key "States" and fills vlStates, the list
                        ' behind the five State_* rows of the status section.
                        Call FillValues("States", vlStates)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 55
                    End If

                    Dim strTable_Persons As String = objConnector.Settings.Table_PERSONEN
                    If strTable_Persons.Length > 0 Then
                        ' vlPersFields backs every person row. Its full content is also what the
                        ' logging block writes out when CategoryModel is 1.
                        Call Fill_FieldList(strTable_Persons, vlPersFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 60
                    End If

                    Dim strTable_Firms As String = objConnector.Settings.Table_FIRMEN
                    If strTable_Firms.Length > 0 Then
                        ' vlFirmFields backs every firm row that follows Table_FIRMEN.
                        Call Fill_FieldList(strTable_Firms, vlFirmFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 65
                    End If

                    Dim strTable_Comms As String = objConnector.Settings.Table_KOMMUNIKATION
                    If strTable_Comms.Length > 0 Then
                        ' vlKommFields backs every communication row, including the ten
                        ' KOMM_SID_Link rows.
                        Call Fill_FieldList(strTable_Comms, vlKommFields)
                    End If

                    '20091203
                    Dim strTable_Verteiler As String = objConnector.Settings.Table_VERTEILER
                    If strTable_Verteiler.Length > 0 Then
                        ' The two distribution list tables fill vlVertFields and vlVertAssFields.
                        ' There is no progress update between them and the communication table.
                        Call Fill_FieldList(strTable_Verteiler, vlVertFields)
                    End If
                    Dim strTable_zVerteiler As String = objConnector.Settings.Table_zVERTEILER
                    If strTable_zVerteiler.Length > 0 Then
                        Call Fill_FieldList(strTable_zVerteiler, vlVertAssFields)
                    End If

                    If dlgWaitForOpts IsNot Nothing Then
                        dlgWaitForOpts.Percent = 70
                    End If

                    '20080222
                    For intIndex As Integer = 1 To 10

                        ' Link settings are read with indices 1 to 10, the same range the row loop
                        ' further down uses to build one section per link.
                        Dim strTable_MainLink As String = objConnector.Settings.LINK_Main_Table(intIndex)
                        If strTable_MainLink.Length > 0 Then
                            ' Main-table fields go to vlLinkMainFields(intIndex). That list backs
                            ' the ID, identifier, three info and complete rows of the same link.
                            Call Fill_FieldList(strTable_MainLink, vlLinkMainFields(intIndex))
                        End If

                        Dim strTable_SubLink As String = objConnector.Settings.LINK_Sub_Table(intIndex)
                        If strTable_SubLink.Length > 0 Then
                            ' Sub-table fields go to vlLinkSubFields(intIndex), which backs the
                            ' LINK_Sub_ID and LINK_Sub_MAINID rows of the same link.
                            Call Fill_FieldList(strTable_SubLink, vlLinkSubFields(intIndex))
                        End If

                        ' The link model decides which table feeds the firm and person ID lists:
                        ' model 0 takes the main table's fields, model 1 the sub table's. Any
                        ' other model value leaves vlLinkIDFields(intIndex) untouched. So does an
                        ' empty table name on the chosen side.
                        Select Case objConnector.Settings.LINK_Model(intIndex)
                            Case 0
                                If strTable_MainLink.Length > 0 Then
                                    ' With model 0, Fill_FieldList is called a second time for the
                                    ' main table, so vlLinkMainFields(intIndex) and
                                    ' vlLinkIDFields(intIndex) both receive its columns.
                                    Call Fill_FieldList(strTable_MainLink, vlLinkIDFields(intIndex))
                                End If
                            Case 1
                                If strTable_SubLink.Length > 0 Then
                                    ' With model 1 the ID list is built from the sub table, the
                                    ' same table that fills vlLinkSubFields(intIndex).
                                    Call Fill_FieldList(strTable_SubLink, vlLinkIDFields(intIndex))
                                End If
                        End Select

                        If dlgWaitForOpts IsNot Nothing Then
                            ' Progress rises by 2 per link: index 1 gives 72 and index 10 gives
                            ' 90, continuing from the 70 set before the loop.
                            dlgWaitForOpts.Percent = (intIndex * 2) + 70
                        End If

                    Next

                    ' The rights row depends on the procedure named here being present in the
                    ' connected database. When it is present, a stored disabled value is raised to
                    ' function_active and any other stored choice is kept. When it is absent, the
                    ' setting is forced to disabled. Just opening the window therefore writes to
                    ' objConnector.Settings. This check has to run before the row code further
                    ' down, which leaves out the rights row while the value is disabled.
                    If objDb_Config.ListProcedures.Contains("cmbt_WELROTRA_tf_Berechtigungen") = True Then
                        With objConnector.Settings
                            If .Db_RightsFunction = enumRightsFunction.disabled Then
                                .Db_RightsFunction = enumRightsFunction.function_active
                            End If
                        End With
                    Else
                        objConnector.Settings.Db_RightsFunction = enumRightsFunction.disabled
                    End If

                    ' The flag is cleared only after the field lists above have been read. With
                    ' read-only settings or without a database configuration it keeps its value.
                    bolReloadDatamodel = False

                End If

            End If

            ' svOptionImage becomes the icon of the CreateMailView action row.
            Dim svFolderImage As Object = ImageList1.Images("Folder")

            Dim svOptionImage As Object = ImageList1.Images("Options")

            ' The grid is limited to one row scroll region, so it cannot be split into separately
            ' scrolling parts.
            grdGeneral.DisplayLayout.MaxRowScrollRegions = 1

            ' A new wrapper around grdGeneral and lblGeneralHelp replaces any earlier one in
            ' objPropertyGrid on each load.
            objPropertyGrid = New clsPropertyGrid(grdGeneral, lblGeneralHelp, True)

            ' Rows are collected here first and handed to the grid in one call at the end.
            Dim objOptionsList As New List(Of clsPropertyGrid.PropertyGridEntry)

            If dlgWaitForOpts IsNot Nothing Then
                dlgWaitForOpts.Percent = 95
            End If

            ' strCultureKey is assigned a section caption before the first row is added, so no row
            ' is built with this empty value.
            Dim strCultureKey As String = String.Empty

            ' Rows go into the list in the order of these Add calls. The row key given as first
            ' argument is separate from the settings property it reads: for example, the
            ' DisplayContactName row reads ContactDisplayName.
            With objOptionsList

                ' Every row added takes the current strCultureKey as its section, so moving a row
                ' past one of the reassignments below moves it into another section.
                strCultureKey = modLanguage.GetCultureString("000616")        'allgemein

                ' bolDirection_isEnabled has not been assigned yet, so this row receives the
                ' declared False. The language reported by modLanguage.SystemLanguage is passed as
                ' the row default.
                .Add(New clsPropertyGrid.PropertyGridEntry("Language", strCultureKey, modLanguage.GetCultureString("000617"), objConnector.Settings.Language, "DropDown", vlLanguage, modLanguage.SystemLanguage, "", modLanguage.GetCultureString("000618"), bolDirection_isEnabled, , True))


                ' The stored value is divided by 1000 for display: a stored 500 shows as 0.5,
                ' which is the row default.
                .Add(New clsPropertyGrid.PropertyGridEntry("TooltippDelay", strCultureKey, modLanguage.GetCultureString("000619"), objConnector.Settings.TooltippDelay / 1000, "Single", , 0.5, "", modLanguage.GetCultureString("000620")))
                ' The same scaling by 1000 applies: a stored 8000 shows as 8, the row default. A
                ' stored value that is not a whole multiple of 1000 divides to a fraction.
                .Add(New clsPropertyGrid.PropertyGridEntry("TooltippDuration", strCultureKey, modLanguage.GetCultureString("000621"), objConnector.Settings.TooltippDuration / 1000, "Integer", , 8, "", modLanguage.GetCultureString("000622")))
                ' The boolean rows in this general section default to False. Only those given a
                ' flag argument, such as Auto_MailAssignmentPanel and DumpForward_AllFolders,
                ' depend on another setting.
                .Add(New clsPropertyGrid.PropertyGridEntry("Auto_InspectorPane", strCultureKey, modLanguage.GetCultureString("000623"), objConnector.Settings.Auto_InspectorPane, "Boolean", , False, "", modLanguage.GetCultureString("000624")))

                '20171208
                .Add(New clsPropertyGrid.PropertyGridEntry("Use_MailAssignmentPanel", strCultureKey, modLanguage.GetCultureString("001109"), objConnector.Settings.Use_MailAssignmentPanel, "Boolean", , False, "", modLanguage.GetCultureString("001110")))

                ' The flag is True while the mail assignment panel is off, which ties this row to
                ' the one above.
                bolMailAddressView_isEnabled = Not (objConnector.Settings.Use_MailAssignmentPanel)

                '20181011
                .Add(New clsPropertyGrid.PropertyGridEntry("Auto_MailAssignmentPanel", strCultureKey, modLanguage.GetCultureString("001120"), objConnector.Settings.Auto_MailAssignmentPanel, "Boolean", , False, "", modLanguage.GetCultureString("001121"), bolMailAddressView_isEnabled))

                'Im Vordergrund
                .Add(New clsPropertyGrid.PropertyGridEntry("WinTopMost_Off", strCultureKey, modLanguage.GetCultureString("001096"), objConnector.Settings.WinTopMost_Off, "Boolean", , False, "", modLanguage.GetCultureString("001097")))

                'es werden alle implementierten Fenster als normale Fenster angezeigt
                bolMailAddressView_isEnabled = objConnector.Settings.WinTopMost_Off

                'Im Vordergrund, einschl. OL
                .Add(New clsPropertyGrid.PropertyGridEntry("WinTopMost_IncludeOLMain", strCultureKey, modLanguage.GetCultureString("001090"), objConnector.Settings.WinTopMost_IncludeOLMain, "Boolean", , False, "", modLanguage.GetCultureString("001091"), bolMailAddressView_isEnabled))

                '20190201
                .Add(New clsPropertyGrid.PropertyGridEntry("DumpInternalMails", strCultureKey, modLanguage.GetCultureString("001116"), objConnector.Settings.DumpInternalMails, "Boolean", , False, "", modLanguage.GetCultureString("001117")))

                '20110608
                .Add(New clsPropertyGrid.PropertyGridEntry("DumpForwards", strCultureKey, modLanguage.GetCultureString("000625"), objConnector.Settings.DumpForwards, "Boolean", , False, "", modLanguage.GetCultureString("000626")))

                ' The flag is True exactly when DumpForwards is off.
                .Add(New clsPropertyGrid.PropertyGridEntry("DumpForward_AllFolders", strCultureKey, modLanguage.GetCultureString("000627"), objConnector.Settings.DumpForward_AllFolders, "Boolean", , False, "", modLanguage.GetCultureString("000628"), Not (objConnector.Settings.DumpForwards)))

                '20121015
                .Add(New clsPropertyGrid.PropertyGridEntry("DumpMeetingItems", strCultureKey, modLanguage.GetCultureString("000629"), objConnector.Settings.DumpMeetingItems, "Boolean", , False, "", modLanguage.GetCultureString("000630")))

                ' Like DumpMeetingItems above, this row passes no flag, so it does not depend on
                ' DumpForwards or on any other row.
                .Add(New clsPropertyGrid.PropertyGridEntry("DumpTaskRequestItems", strCultureKey, modLanguage.GetCultureString("000631"), objConnector.Settings.DumpTaskRequestItems, "Boolean", , False, "", modLanguage.GetCultureString("000632")))

                '20181105
                .Add(New clsPropertyGrid.PropertyGridEntry("SupportApptDragDrop", strCultureKey, modLanguage.GetCultureString("001124"), objConnector.Settings.SupportApptDragDrop, "Boolean", , False, "", modLanguage.GetCultureString("001125")))

                .Add(New clsPropertyGrid.PropertyGridEntry("ContactInfoInBody", strCultureKey, modLanguage.GetCultureString("000633"), objConnector.Settings.ContactInfoInBody, "Boolean", , False, "", modLanguage.GetCultureString("000634")))

                ' The flag is True only while KOMM_RECID_KOMM is empty.
                bolDirection_isEnabled = (objConnector.Settings.KOMM_RECID_KOMM.Length = 0)

                ' MailTasks_AskOnDump is tied to KOMM_RECID_KOMM, a communication column that gets
                ' its own row, with a constant False flag, much further down in the communication
                ' section.
                .Add(New clsPropertyGrid.PropertyGridEntry("MailTasks_AskOnDump", strCultureKey, modLanguage.GetCultureString("000635"), objConnector.Settings.MailTasks_AskOnDump, "Boolean", , False, "", modLanguage.GetCultureString("000636"), bolDirection_isEnabled))
                ' The row key DisplayContactName differs from the property it shows,
                ' ContactDisplayName. The flag computed right after this row reads that same
                ' property.
                .Add(New clsPropertyGrid.PropertyGridEntry("DisplayContactName", strCultureKey, modLanguage.GetCultureString("000637"), objConnector.Settings.ContactDisplayName, "Boolean", , False, "", modLanguage.GetCultureString("000638")))

                ' The flag is reused for the two display-name rows below and is True while
                ' ContactDisplayName is off.
                bolDirection_isEnabled = Not objConnector.Settings.ContactDisplayName
                ' The dropdown stores start and stop character as one value, e.g. "[" and "]" give
                ' "[]". The value matches an entry only when the pair equals one of the three keys
                ' of vlOptionCat.
                Dim strComboValue As String = objConnector.Settings.ContactDisplayName_StartChar & objConnector.Settings.ContactDisplayName_StopChar
                ' The maximum length is shown as stored, with no scaling, and its row default is
                ' 15.
                .Add(New clsPropertyGrid.PropertyGridEntry("DisplayContactName_MaxLength", strCultureKey, modLanguage.GetCultureString("000639"), objConnector.Settings.ContactDisplayName_MaxLength, "Integer", , 15, "", modLanguage.GetCultureString("000640"), bolDirection_isEnabled))
                ' Both display-name rows take the flag computed from ContactDisplayName. The
                ' default "[]" is the first key of vlOptionCat.
                .Add(New clsPropertyGrid.PropertyGridEntry("DisplayContactName_StartStopChars", strCultureKey, modLanguage.GetCultureString("000641"), strComboValue, "DropDown", vlOptionCat, "[]", "", modLanguage.GetCultureString("000642"), bolDirection_isEnabled))

                ' This call blocks the current thread for 100 ms between the general rows and the
                ' database rows.
                System.Threading.Thread.Sleep(100)

                ' Everything from here to the end of the list needs editable settings. Otherwise
                ' the grid holds only the general rows above.
                If objConnector.Settings.SettingsEditable = True Then

                    '20201105
                    .Add(New clsPropertyGrid.PropertyGridEntry("MailBody_OptimizeRows", strCultureKey, modLanguage.GetCultureString("001104"), objConnector.Settings.MailBody_OptimizeRows, "Boolean", , False, "", modLanguage.GetCultureString("001105")))

                    ' MailBody_OptimizeRows, AlwaysRefreshLetterAddress and OldLetterAddressFormat
                    ' are plain boolean rows with default False and no flag. Like everything in
                    ' this branch, they appear only with editable settings and stay in the first
                    ' section, because strCultureKey is not reassigned until the view rows.
                    .Add(New clsPropertyGrid.PropertyGridEntry("AlwaysRefreshLetterAddress", strCultureKey, modLanguage.GetCultureString("000643"), objConnector.Settings.AlwaysRefreshLetterAddress, "Boolean", , False, "", modLanguage.GetCultureString("000644")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("OldLetterAddressFormat", strCultureKey, modLanguage.GetCultureString("000645"), objConnector.Settings.OldLetterAddressFormat, "Boolean", , False, "", modLanguage.GetCultureString("000646")))
                    ' MeetingSupport uses the "OptionSet" type with vlMeetingsView and default 0.
                    ' The two participant rows in the communication section read the same setting
                    ' to compute their flag.
                    .Add(New clsPropertyGrid.PropertyGridEntry("MeetingSupport", strCultureKey, modLanguage.GetCultureString("000647"), objConnector.Settings.MeetingSupport, "OptionSet", vlMeetingsView, 0, "", modLanguage.GetCultureString("000648")))

                    '20101202
                    .Add(New clsPropertyGrid.PropertyGridEntry("FirstLinkOnly", strCultureKey, modLanguage.GetCultureString("001093"), objConnector.Settings.FirstLinkOnly, "Boolean", , False, "", modLanguage.GetCultureString("001094")))

                    '20220203
                    If objConnector.Settings.Db_RightsFunction > enumRightsFunction.disabled Then
                        ' This row is reached when the procedure check above left a value other
                        ' than disabled. Without a database configuration the check does not run,
                        ' so the stored value alone decides.
                        .Add(New clsPropertyGrid.PropertyGridEntry("Db_RightsFunction", strCultureKey, modLanguage.GetCultureString("001113"), objConnector.Settings.Db_RightsFunction, "DropDown", vlAccessRight, enumRightsFunction.function_active, "", modLanguage.GetCultureString("001114")))
                    End If

                    ' The same scaling by 1000 applies: a stored 10000 shows as 10, the row
                    ' default.
                    .Add(New clsPropertyGrid.PropertyGridEntry("SQL_WatchInterval", strCultureKey, modLanguage.GetCultureString("000649"), objConnector.Settings.SQL_WatchInterval / 1000, "Integer", , 10, "", modLanguage.GetCultureString("000650")))
                    ' MaxEventRepeats is shown as stored, without the division by 1000 used for
                    ' the interval rows, and defaults to 0. MaxSaveMailRepeats below follows the
                    ' same rule.
                    .Add(New clsPropertyGrid.PropertyGridEntry("MaxEventRepeats", strCultureKey, modLanguage.GetCultureString("000651"), objConnector.Settings.MaxEventRepeats, "Integer", , 0, "", modLanguage.GetCultureString("000652")))

                    '20200918
                    .Add(New clsPropertyGrid.PropertyGridEntry("MaxSaveMailRepeats", strCultureKey, modLanguage.GetCultureString("001088"), objConnector.Settings.MaxSaveMailRepeats, "Integer", , 0, "", modLanguage.GetCultureString("001089")))

                    .Add(New clsPropertyGrid.PropertyGridEntry("CRX_Extension", strCultureKey, modLanguage.GetCultureString("000925"), objConnector.Settings.CRX_Extension, "DropDown", vlFileType_REL, "crx", "", modLanguage.GetCultureString("000926")))

                    ' Starts the view section. The five view rows that follow, including
                    ' DistributionView, all choose from vlcRMViews.
                    strCultureKey = modLanguage.GetCultureString("000653")
                    ' These view rows choose from vlcRMViews, which this method does not fill.
                    ' Their defaults are localized strings, so they follow the interface language.
                    .Add(New clsPropertyGrid.PropertyGridEntry("cRM_CommView", strCultureKey, modLanguage.GetCultureString("000654"), objConnector.Settings.cRM_CommView, "DropDown", vlcRMViews, modLanguage.GetCultureString("000662"), "", modLanguage.GetCultureString("000655"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("cRM_PersonView", strCultureKey, modLanguage.GetCultureString("000656"), objConnector.Settings.cRM_PersonView, "DropDown", vlcRMViews, modLanguage.GetCultureString("000663"), "", modLanguage.GetCultureString("000657"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("cRM_CompanyView", strCultureKey, modLanguage.GetCultureString("000658"), objConnector.Settings.cRM_CompanyView, "DropDown", vlcRMViews, modLanguage.GetCultureString("000664"), "", modLanguage.GetCultureString("000659"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("cRM_EmployeeView", strCultureKey, modLanguage.GetCultureString("000660"), objConnector.Settings.cRM_EmployeeView, "DropDown", vlcRMViews, modLanguage.GetCultureString("000665"), "", modLanguage.GetCultureString("000661"), , , True))

                    ' The flag is True while no distribution list table is configured. Only the
                    ' DistributionView row uses it.
                    bolDirection_isEnabled = (objConnector.Settings.Table_VERTEILER.Length = 0)
                    ' The key DistributionView reads cRM_DistributionView, unlike the four rows
                    ' above, whose keys match their property names.
                    .Add(New clsPropertyGrid.PropertyGridEntry("DistributionView", strCultureKey, modLanguage.GetCultureString("000666"), objConnector.Settings.cRM_DistributionView, "DropDown", vlcRMViews, modLanguage.GetCultureString("000667"), "", modLanguage.GetCultureString("000668"), bolDirection_isEnabled, , True))

                    strCultureKey = modLanguage.GetCultureString("000669")
                    ' The row key cRM_Modeltype_TypDir reads TypDirModel. Its list,
                    ' vlDirectionModel, has keys 0 and 1, and the flag computed below compares the
                    ' setting with 1.
                    .Add(New clsPropertyGrid.PropertyGridEntry("cRM_Modeltype_TypDir", strCultureKey, modLanguage.GetCultureString("000670"), objConnector.Settings.TypDirModel, "DropDown", vlDirectionModel, 0, "", modLanguage.GetCultureString("000671")))

                    ' Model 1 sets the flag passed to the ID rows of both the type and the
                    ' direction sections (Type_ID and DIR_ID).
                    bolDirection_isEnabled = (objConnector.Settings.TypDirModel = 1)

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000672")
                    ' Table rows choose from vlDbTables. The field rows that follow use the list
                    ' read for the table name stored when this load started. Picking another table
                    ' in this row does not refresh them within this method.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_TYP", strCultureKey, modLanguage.GetCultureString("000673"), objConnector.Settings.Table_TYP, "DropDown", vlDbTables, "TYP", "", modLanguage.GetCultureString("000674"), , , True))
                    ' The ID row is the only type row given the flag, so TypDirModel decides it
                    ' while the name row and the three display rows pass none. Its default SID_TYP
                    ' follows the rule of every non-link row captioned ID: SID_ plus the section's
                    ' default table name, so RICHTUNGEN gives SID_RICHTUNGEN.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Type_ID", strCultureKey, "ID", objConnector.Settings.Type_ID, "DropDown", vlTypFields, "SID_TYP", "", modLanguage.GetCultureString("000675"), bolDirection_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Type_Name", strCultureKey, modLanguage.GetCultureString("000676"), objConnector.Settings.Type_Name, "DropDown", vlTypFields, "BEZEICHNUNG", "", modLanguage.GetCultureString("000677"), , , True))
                    ' The three display rows choose from vlTypes, the values FillValues read for
                    ' the type table. Their defaults are literal strings, not localized ones.
                    .Add(New clsPropertyGrid.PropertyGridEntry("TypeID_Mail_Disp", strCultureKey, modLanguage.GetCultureString("000678"), objConnector.Settings.TypeID_Mail_Disp, "DropDown", vlTypes, "Mail", "", modLanguage.GetCultureString("000679"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("TypeID_Appt_Disp", strCultureKey, modLanguage.GetCultureString("000680"), objConnector.Settings.TypeID_Appt_Disp, "DropDown", vlTypes, "Termin", "", modLanguage.GetCultureString("000681"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("TypeID_Task_Disp", strCultureKey, modLanguage.GetCultureString("000682"), objConnector.Settings.TypeID_Task_Disp, "DropDown", vlTypes, "Aufgabe", "", modLanguage.GetCultureString("000683"), , , True))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000684")
                    ' Laid out like the type section: table, ID, name and display rows, with the
                    ' TypDirModel flag on the ID row only.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_DIRECTION", strCultureKey, modLanguage.GetCultureString("000685"), objConnector.Settings.Table_DIRECTION, "DropDown", vlDbTables, "RICHTUNGEN", "", modLanguage.GetCultureString("000686"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("DIR_ID", strCultureKey, "ID", objConnector.Settings.DIR_ID, "DropDown", vlDirFields, "SID_RICHTUNGEN", "", modLanguage.GetCultureString("000687"), bolDirection_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("DIR_Name", strCultureKey, modLanguage.GetCultureString("000676"), objConnector.Settings.DIR_Name, "DropDown", vlDirFields, "BEZEICHNUNG", "", modLanguage.GetCultureString("000688"), , , True))
                    ' The three direction display rows choose from vlDirections and, like the type
                    ' display rows, carry literal default strings.
                    .Add(New clsPropertyGrid.PropertyGridEntry("TypeID_DirInBound_Disp", strCultureKey, modLanguage.GetCultureString("000689"), objConnector.Settings.TypeID_DirInBound_Disp, "DropDown", vlDirections, "eingehend", "", modLanguage.GetCultureString("000690"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("TypeID_DirOutBound_Disp", strCultureKey, modLanguage.GetCultureString("000691"), objConnector.Settings.TypeID_DirOutBound_Disp, "DropDown", vlDirections, "ausgehend", "", modLanguage.GetCultureString("000692"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("TypeID_DirInternal_Disp", strCultureKey, modLanguage.GetCultureString("000693"), objConnector.Settings.TypeID_DirInternal_Disp, "DropDown", vlDirections, "im Hause", "", modLanguage.GetCultureString("000694"), , , True))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000695")
                    ' The default table KOMMUNIKATIONEN and the name default PRIO match the
                    ' KOMM_Prio default further down, so by default priority is read from a column
                    ' of the communication table.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_PRIO", strCultureKey, modLanguage.GetCultureString("000696"), objConnector.Settings.Table_PRIO, "DropDown", vlDbTables, "KOMMUNIKATIONEN", "", modLanguage.GetCultureString("000697"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Prio_Name", strCultureKey, modLanguage.GetCultureString("000676"), objConnector.Settings.Prio_Name, "DropDown", vlPrioFields, "PRIO", "", modLanguage.GetCultureString("000698"), , , True))
                    ' Each priority row maps one level to an entry of vlPrios. The defaults
                    ' combine a number and a text, for example "2 = normal" for Prio_Normal.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Prio_Low", strCultureKey, modLanguage.GetCultureString("000699"), objConnector.Settings.Prio_Low, "DropDown", vlPrios, "1 = niedrig", "", modLanguage.GetCultureString("000700"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Prio_Normal", strCultureKey, modLanguage.GetCultureString("000701"), objConnector.Settings.Prio_Normal, "DropDown", vlPrios, "2 = normal", "", modLanguage.GetCultureString("000702"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Prio_High", strCultureKey, modLanguage.GetCultureString("000703"), objConnector.Settings.Prio_High, "DropDown", vlPrios, "3 = hoch", "", modLanguage.GetCultureString("000704"), , , True))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000705")
                    ' As with priority, the default table KOMMUNIKATIONEN and the name default
                    ' STATUS match the KOMM_Status default further down.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_STATUS", strCultureKey, modLanguage.GetCultureString("000706"), objConnector.Settings.Table_STATUS, "DropDown", vlDbTables, "KOMMUNIKATIONEN", "", modLanguage.GetCultureString("000707"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Status_Name", strCultureKey, modLanguage.GetCultureString("000676"), objConnector.Settings.Status_Name, "DropDown", vlStateFields, "STATUS", "", modLanguage.GetCultureString("000708"), , , True))
                    ' The five status rows choose from vlStates, with numbered default texts
                    ' running from "0 = nicht begonnen" to "4 = zurückgestellt".
                    .Add(New clsPropertyGrid.PropertyGridEntry("State_NotStarted", strCultureKey, modLanguage.GetCultureString("000709"), objConnector.Settings.State_NotStarted, "DropDown", vlStates, "0 = nicht begonnen", "", modLanguage.GetCultureString("000710"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("State_InProgress", strCultureKey, modLanguage.GetCultureString("000711"), objConnector.Settings.State_InProgress, "DropDown", vlStates, "1 = In Bearbeitung", "", modLanguage.GetCultureString("000712"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("State_Complete", strCultureKey, modLanguage.GetCultureString("000713"), objConnector.Settings.State_Complete, "DropDown", vlStates, "2 = erledigt", "", modLanguage.GetCultureString("000714"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("State_Waiting", strCultureKey, modLanguage.GetCultureString("000715"), objConnector.Settings.State_Waiting, "DropDown", vlStates, "3 = warten", "", modLanguage.GetCultureString("000716"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("State_Deferred", strCultureKey, modLanguage.GetCultureString("000717"), objConnector.Settings.State_Deferred, "DropDown", vlStates, "4 = zurückgestellt", "", modLanguage.GetCultureString("000718"), , , True))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000719")
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryModel", strCultureKey, modLanguage.GetCultureString("000720"), objConnector.Settings.CategoryModel, "DropDown", vlCategoryModel, 0, "", modLanguage.GetCultureString("000721")))

                    ' Categories follow two models. With 0, the flag is True for the category
                    ' table, the association table and PERS_Kategorie. With 1, it is True for
                    ' FIRM_Kategorie and KOMM_Kategorie. The three LASTKAT rows test CategoryModel
                    ' <> 1 instead, which gives a different result from = 0 for any value other
                    ' than 0 and 1.
                    bolCategories_isEnabled = (objConnector.Settings.CategoryModel = 0)
                    ' All seven rows of the category section, from Table_Categories to
                    ' Categorie_IsContact, take the CategoryModel = 0 flag.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_Categories", strCultureKey, modLanguage.GetCultureString("000722"), objConnector.Settings.Table_Categories, "DropDown", vlDbTables, "KATEGORIEN", "", modLanguage.GetCultureString("000723"), bolCategories_isEnabled, , True))

                    .Add(New clsPropertyGrid.PropertyGridEntry("CategorySID", strCultureKey, "ID", objConnector.Settings.CategorySID, "DropDown", vlCatFields, "SID_KATEGORIEN", "", modLanguage.GetCultureString("000724"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryName", strCultureKey, modLanguage.GetCultureString("000676"), objConnector.Settings.CategoryName, "DropDown", vlCatFields, "BEZEICHNUNG", "", modLanguage.GetCultureString("000725"), bolCategories_isEnabled, , True))
                    ' The four Categorie_Is* rows pick columns of the category table. Their
                    ' defaults are MAILKATEGORIE, TERMINKATEGORIE, AUFGABENKATEGORIE and
                    ' KONTAKTKATEGORIE.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Categorie_IsMail", strCultureKey, modLanguage.GetCultureString("000726"), objConnector.Settings.Categorie_IsMail, "DropDown", vlCatFields, "MAILKATEGORIE", "", modLanguage.GetCultureString("000727"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Categorie_IsAppt", strCultureKey, modLanguage.GetCultureString("000728"), objConnector.Settings.Categorie_IsAppt, "DropDown", vlCatFields, "TERMINKATEGORIE", "", modLanguage.GetCultureString("000729"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Categorie_IsTask", strCultureKey, modLanguage.GetCultureString("000730"), objConnector.Settings.Categorie_IsTask, "DropDown", vlCatFields, "AUFGABENKATEGORIE", "", modLanguage.GetCultureString("000731"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("Categorie_IsContact", strCultureKey, modLanguage.GetCultureString("000732"), objConnector.Settings.Categorie_IsContact, "DropDown", vlCatFields, "KONTAKTKATEGORIE", "", modLanguage.GetCultureString("000733"), bolCategories_isEnabled, , True))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000734")

                    ' This row shares the flag computed for the category table, so both tables
                    ' follow CategoryModel together.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_CategoryAss", strCultureKey, modLanguage.GetCultureString("000735"), objConnector.Settings.Table_CategoryAss, "DropDown", vlDbTables, "zKATEGORIEN", "", modLanguage.GetCultureString("000736"), bolCategories_isEnabled, , True))

                    ' The association rows pick from vlCatAssFields. A column that refers to
                    ' another table defaults to RECID_ plus that table's default name, for example
                    ' RECID_KATEGORIEN. The person, communication and distribution list sections
                    ' follow the same rule.
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssSID", strCultureKey, "ID", objConnector.Settings.CategoryAssSID, "DropDown", vlCatAssFields, "SID_zKATEGORIEN", "", modLanguage.GetCultureString("000737"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssRECID_Cat", strCultureKey, modLanguage.GetCultureString("000738"), objConnector.Settings.CategoryAssRECID_Cat, "DropDown", vlCatAssFields, "RECID_KATEGORIEN", "", modLanguage.GetCultureString("000739"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssRECID_Comm", strCultureKey, modLanguage.GetCultureString("000740"), objConnector.Settings.CategoryAssRECID_Comm, "DropDown", vlCatAssFields, "RECID_KOMMUNIKATION", "", modLanguage.GetCultureString("000741"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssRECID_A", strCultureKey, modLanguage.GetCultureString("000742"), objConnector.Settings.CategoryAssRECID_A, "DropDown", vlCatAssFields, "RECID_FIRMEN", "", modLanguage.GetCultureString("000743"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssRECID_P", strCultureKey, modLanguage.GetCultureString("000744"), objConnector.Settings.CategoryAssRECID_P, "DropDown", vlCatAssFields, "RECID_PERSONEN", "", modLanguage.GetCultureString("000745"), bolCategories_isEnabled, , True))

                    ' The four audit rows use the caption and description keys 000746 to 000753
                    ' and the defaults ERFDAT, ERFUSER, LASTDAT and LASTUSER. The person, firm,
                    ' communication and both distribution list sections repeat this same set.
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssCreated", strCultureKey, modLanguage.GetCultureString("000746"), objConnector.Settings.CategoryAssCreated, "DropDown", vlCatAssFields, "ERFDAT", "", modLanguage.GetCultureString("000747"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssCreator", strCultureKey, modLanguage.GetCultureString("000748"), objConnector.Settings.CategoryAssCreator, "DropDown", vlCatAssFields, "ERFUSER", "", modLanguage.GetCultureString("000749"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssEdited", strCultureKey, modLanguage.GetCultureString("000750"), objConnector.Settings.CategoryAssEdited, "DropDown", vlCatAssFields, "LASTDAT", "", modLanguage.GetCultureString("000751"), bolCategories_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("CategoryAssEditor", strCultureKey, modLanguage.GetCultureString("000752"), objConnector.Settings.CategoryAssEditor, "DropDown", vlCatAssFields, "LASTUSER", "", modLanguage.GetCultureString("000753"), bolCategories_isEnabled, , True))

                    '------------------------------
                    bolMailAddress_isEnabled = False
                    strCultureKey = modLanguage.GetCultureString("000754")
                    ' The model row passes no flag. Only the rows after it depend on
                    ' MailAddressModel and on the mail address table setting.
                    .Add(New clsPropertyGrid.PropertyGridEntry("MailAddressModel", strCultureKey, modLanguage.GetCultureString("000755"), objConnector.Settings.MailAddressModel, "DropDown", vlMailAddressModel, 0, "", modLanguage.GetCultureString("000756")))

                    ' The flag for the action row is True when a mail address table is set or when
                    ' there is no database configuration at all.
                    bolMailAddress_isEnabled = (objConnector.Settings.Table_MAILADDRESSES.Length > 0 OrElse objDb_Config Is Nothing)
                    '20170831
                    .Add(New clsPropertyGrid.PropertyGridEntry("CreateMailView", strCultureKey, modLanguage.GetCultureString("000757"), "", "CustomAction", , "", "", modLanguage.GetCultureString("000758"), bolMailAddress_isEnabled, svOptionImage))

                    ' The flag is recomputed for the address table rows: True for model 0, the
                    ' first key of vlMailAddressModel.
                    bolMailAddress_isEnabled = (objConnector.Settings.MailAddressModel = 0)
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_MAILADDRESSES", strCultureKey, modLanguage.GetCultureString("000759"), objConnector.Settings.Table_MAILADDRESSES, "DropDown", vlDbTables, "MAILADRESSEN", "", modLanguage.GetCultureString("000760"), bolMailAddress_isEnabled, , True))
                    ' The source rows read columns of the mail address table: TABELLE for the
                    ' source table, SID for the source record and EMAIL for the address.
                    .Add(New clsPropertyGrid.PropertyGridEntry("MAILADDRESSES_SrcTable", strCultureKey, modLanguage.GetCultureString("000761"), objConnector.Settings.MAILADDRESSES_SrcTable, "DropDown", vlMailAddrFields, "TABELLE", "", modLanguage.GetCultureString("000762"), bolMailAddress_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("MAILADDRESSES_SrcSID", strCultureKey, modLanguage.GetCultureString("000763"), objConnector.Settings.MAILADDRESSES_SrcSID, "DropDown", vlMailAddrFields, "SID", "", modLanguage.GetCultureString("000764"), bolMailAddress_isEnabled, , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("MAILADDRESSES_Mail", strCultureKey, modLanguage.GetCultureString("000765"), objConnector.Settings.MAILADDRESSES_Mail, "DropDown", vlMailAddrFields, "EMAIL", "", modLanguage.GetCultureString("000766"), bolMailAddress_isEnabled, , True))

                    '------------------------------

                    bolMailAddress_isEnabled = False
                    strCultureKey = modLanguage.GetCultureString("000767")
                    ' The country rows pass a constant False flag, independent of any model
                    ' setting.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_LAND", strCultureKey, modLanguage.GetCultureString("000768"), objConnector.Settings.Table_LAND, "DropDown", vlDbTables, "LAENDER", "", modLanguage.GetCultureString("000769"), bolMailAddress_isEnabled))
                    .Add(New clsPropertyGrid.PropertyGridEntry("LAND_kurz", strCultureKey, modLanguage.GetCultureString("000770"), objConnector.Settings.LAND_kurz, "DropDown", vlCountryFields, "LAND", "", modLanguage.GetCultureString("000771"), bolMailAddress_isEnabled))
                    .Add(New clsPropertyGrid.PropertyGridEntry("LAND_Lang", strCultureKey, modLanguage.GetCultureString("000772"), objConnector.Settings.LAND_Lang, "DropDown", vlCountryFields, "BEZEICHNUNG", "", modLanguage.GetCultureString("000773"), bolMailAddress_isEnabled))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000774")
                    ' Each employee row passes its section by calling GetCultureString with
                    ' "000774" again, the key just stored in strCultureKey, instead of reusing the
                    ' variable.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_EMP", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000775"), objConnector.Settings.Table_EMP, "DropDown", vlDbTables, "MITARBEITER", "", modLanguage.GetCultureString("000776"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_SID", modLanguage.GetCultureString("000774"), "ID", objConnector.Settings.EMP_SID, "DropDown", vlEmpFields, "SID_MITARBEITER", "", modLanguage.GetCultureString("000777"), , , True))
                    ' EMP_UserName defaults to CRMUSERNAME, the same column that the PERS_REL_Emp,
                    ' FIRM_REL_Emp and KOMM_REL_Emp rows default to.
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_UserName", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000552"), objConnector.Settings.EMP_UserName, "DropDown", vlEmpFields, "CRMUSERNAME", "", modLanguage.GetCultureString("000778"), , , True))
                    ' Anrede, Titel, Vorname, Funktion and Grad pass no flag and nothing after the
                    ' description. SID, UserName, Name and Mail pass True as the last argument.
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_Anrede", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000779"), objConnector.Settings.EMP_Anrede, "DropDown", vlEmpFields, "ANREDE", "", modLanguage.GetCultureString("000780")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_Titel", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000781"), objConnector.Settings.EMP_Titel, "DropDown", vlEmpFields, "TITEL", "", modLanguage.GetCultureString("000782")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_Vorname", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000783"), objConnector.Settings.EMP_Vorname, "DropDown", vlEmpFields, "VORNAME", "", modLanguage.GetCultureString("000784")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_Name", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000785"), objConnector.Settings.EMP_Name, "DropDown", vlEmpFields, "NAME", "", modLanguage.GetCultureString("000786"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_Mail", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000765"), objConnector.Settings.EMP_Mail, "DropDown", vlEmpFields, "EMAIL1", "", modLanguage.GetCultureString("000787"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_Funktion", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000788"), objConnector.Settings.EMP_Funktion, "DropDown", vlEmpFields, "FUNKTION", "", modLanguage.GetCultureString("000789")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("EMP_Grad", modLanguage.GetCultureString("000774"), modLanguage.GetCultureString("000790"), objConnector.Settings.EMP_Grad, "DropDown", vlEmpFields, "GRAD", "", modLanguage.GetCultureString("000791")))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000792")

                    '20210407 Personendaten + Anmerkung

                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_PERSONEN", strCultureKey, modLanguage.GetCultureString("000793"), objConnector.Settings.Table_PERSONEN, "DropDown", vlDbTables, "PERSONEN", "", modLanguage.GetCultureString("000794"), , , True))
                    ' Every person row reads its columns from vlPersFields. That list depends on
                    ' the Table_PERSONEN value stored when the load began, not on a table picked
                    ' in the row above.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SID", strCultureKey, "ID", objConnector.Settings.PERS_SID, "DropDown", vlPersFields, "SID_PERSONEN", "", modLanguage.GetCultureString("000795"), , , True))

                    '20171107
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Kennung", strCultureKey, modLanguage.GetCultureString("001141"), objConnector.Settings.PERS_Kennung, "DropDown", vlPersFields, "KUNDENNUMM", "", modLanguage.GetCultureString("001142")))

                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Anrede", strCultureKey, modLanguage.GetCultureString("000779"), objConnector.Settings.PERS_Anrede, "DropDown", vlPersFields, "ANREDE", "", modLanguage.GetCultureString("000796")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Titel", strCultureKey, modLanguage.GetCultureString("000781"), objConnector.Settings.PERS_Titel, "DropDown", vlPersFields, "TITEL", "", modLanguage.GetCultureString("000797")))
                    ' PERS_Grade defaults to AKAD_GRAD, while PERS_Grad below defaults to GRAD.
                    ' They are separate settings with separate caption keys, 000798 and 000790.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Grade", strCultureKey, modLanguage.GetCultureString("000798"), objConnector.Settings.PERS_Grade, "DropDown", vlPersFields, "AKAD_GRAD", "", modLanguage.GetCultureString("000799")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Vorname", strCultureKey, modLanguage.GetCultureString("000783"), objConnector.Settings.PERS_Vorname, "DropDown", vlPersFields, "VORNAME", "", modLanguage.GetCultureString("000800"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Name", strCultureKey, modLanguage.GetCultureString("000785"), objConnector.Settings.PERS_Name, "DropDown", vlPersFields, "NAME", "", modLanguage.GetCultureString("000801"), , , True))
                    ' No column name is suggested for this row, unlike its neighbours. The same
                    ' holds for every other row in this section whose default is "".
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Namenszusatz", strCultureKey, modLanguage.GetCultureString("000802"), objConnector.Settings.PERS_Namenszusatz, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000803")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Briefanrede", strCultureKey, modLanguage.GetCultureString("000804"), objConnector.Settings.PERS_Briefanrede, "DropDown", vlPersFields, "ANREDEBRF", "", modLanguage.GetCultureString("000805")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Grad", strCultureKey, modLanguage.GetCultureString("000790"), objConnector.Settings.PERS_Grad, "DropDown", vlPersFields, "GRAD", "", modLanguage.GetCultureString("000806")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Position", strCultureKey, modLanguage.GetCultureString("000807"), objConnector.Settings.PERS_Position, "DropDown", vlPersFields, "FUNKTION", "", modLanguage.GetCultureString("000808")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Abteilung", strCultureKey, modLanguage.GetCultureString("000809"), objConnector.Settings.PERS_Abteilung, "DropDown", vlPersFields, "ABTEILUNG", "", modLanguage.GetCultureString("000810")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Geburtstag", strCultureKey, modLanguage.GetCultureString("000811"), objConnector.Settings.PERS_Geburtstag, "DropDown", vlPersFields, "GEBURTSTAG", "", modLanguage.GetCultureString("000812")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Jahrestag", strCultureKey, modLanguage.GetCultureString("000813"), objConnector.Settings.PERS_Jahrestag, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000814")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Sprache", strCultureKey, modLanguage.GetCultureString("000815"), objConnector.Settings.PERS_Sprache, "DropDown", vlPersFields, "SPRACHE", "", modLanguage.GetCultureString("000816")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Foto", strCultureKey, modLanguage.GetCultureString("000817"), objConnector.Settings.PERS_Foto, "DropDown", vlPersFields, "FOTO", "", modLanguage.GetCultureString("000818")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Bemerkung", strCultureKey, modLanguage.GetCultureString("000819"), objConnector.Settings.PERS_Bemerkung, "DropDown", vlPersFields, "BEMERKUNG", "", modLanguage.GetCultureString("000820")))

                    '20151006
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Telefon", strCultureKey, modLanguage.GetCultureString("000823"), objConnector.Settings.PERS_Telefon, "DropDown", vlPersFields, "TELEFON1", "", modLanguage.GetCultureString("000824")))
                    ' Where a column is suggested, the phone rows default to TELEFON1, MOBIL1,
                    ' MOBIL2 and TELFAX1. FunkTelefon and HauptTelefon default to "" and leave the
                    ' choice open.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Mobil", strCultureKey, modLanguage.GetCultureString("000825"), objConnector.Settings.PERS_Mobil, "DropDown", vlPersFields, "MOBIL1", "", modLanguage.GetCultureString("000826")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_AutoTelefon", strCultureKey, modLanguage.GetCultureString("000827"), objConnector.Settings.PERS_AutoTelefon, "DropDown", vlPersFields, "MOBIL2", "", modLanguage.GetCultureString("000828")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_FunkTelefon", strCultureKey, modLanguage.GetCultureString("000829"), objConnector.Settings.PERS_FunkTelefon, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000830")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_HauptTelefon", strCultureKey, modLanguage.GetCultureString("000831"), objConnector.Settings.PERS_HauptTelefon, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000832")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Telefax", strCultureKey, modLanguage.GetCultureString("000833"), objConnector.Settings.PERS_Telefax, "DropDown", vlPersFields, "TELFAX1", "", modLanguage.GetCultureString("000834")))

                    ' PERS_Mail defaults to EMAIL1, the same default as EMP_Mail and FIRM_Mail.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Mail", strCultureKey, modLanguage.GetCultureString("000835"), objConnector.Settings.PERS_Mail, "DropDown", vlPersFields, "EMAIL1", "", modLanguage.GetCultureString("000836"), , , True))

                    '20151006
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Strasse", strCultureKey, modLanguage.GetCultureString("000837"), objConnector.Settings.PERS_PRIV_Strasse, "DropDown", vlPersFields, "PRIVATSTRASSE", "", modLanguage.GetCultureString("000838")))
                    ' The private address rows default to PRIVAT* columns, with two kinds of
                    ' exception. Postfach and Bundesland default to "", and Web defaults to
                    ' INTERNET, like FIRM_Web.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Postfach", strCultureKey, modLanguage.GetCultureString("000839"), objConnector.Settings.PERS_PRIV_Postfach, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000840")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_PLZ", strCultureKey, modLanguage.GetCultureString("000841"), objConnector.Settings.PERS_PRIV_PLZ, "DropDown", vlPersFields, "PRIVATPLZ", "", modLanguage.GetCultureString("000842")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Ort", strCultureKey, modLanguage.GetCultureString("000843"), objConnector.Settings.PERS_PRIV_Ort, "DropDown", vlPersFields, "PRIVATORT", "", modLanguage.GetCultureString("000844")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Bundesland", strCultureKey, modLanguage.GetCultureString("000845"), objConnector.Settings.PERS_PRIV_Bundesland, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000846")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Land", strCultureKey, modLanguage.GetCultureString("000847"), objConnector.Settings.PERS_PRIV_Land, "DropDown", vlPersFields, "PRIVATLAND", "", modLanguage.GetCultureString("000848")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Telefon", strCultureKey, modLanguage.GetCultureString("000849"), objConnector.Settings.PERS_PRIV_Telefon, "DropDown", vlPersFields, "PRIVATTELFON", "", modLanguage.GetCultureString("000850")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Telefax", strCultureKey, modLanguage.GetCultureString("000851"), objConnector.Settings.PERS_PRIV_Telefax, "DropDown", vlPersFields, "PRIVATTELFAX", "", modLanguage.GetCultureString("000852")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_PRIV_Web", strCultureKey, modLanguage.GetCultureString("000853"), objConnector.Settings.PERS_PRIV_Web, "DropDown", vlPersFields, "INTERNET", "", modLanguage.GetCultureString("000854")))

                    '20200519
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SONST_Strasse", strCultureKey, modLanguage.GetCultureString("000855"), objConnector.Settings.PERS_SONST_Strasse, "DropDown", vlPersFields, "BESUCHSTRASSE", "", modLanguage.GetCultureString("000856")))
                    ' The other-address rows follow the same shape with BESUCH* defaults. Again
                    ' Postfach and Bundesland suggest no column.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SONST_Postfach", strCultureKey, modLanguage.GetCultureString("000857"), objConnector.Settings.PERS_SONST_Postfach, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000858")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SONST_PLZ", strCultureKey, modLanguage.GetCultureString("000859"), objConnector.Settings.PERS_SONST_PLZ, "DropDown", vlPersFields, "BESUCHPLZ", "", modLanguage.GetCultureString("000860")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SONST_Ort", strCultureKey, modLanguage.GetCultureString("000861"), objConnector.Settings.PERS_SONST_Ort, "DropDown", vlPersFields, "BESUCHORT", "", modLanguage.GetCultureString("000862")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SONST_Bundesland", strCultureKey, modLanguage.GetCultureString("000863"), objConnector.Settings.PERS_SONST_Bundesland, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000864")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SONST_Land", strCultureKey, modLanguage.GetCultureString("000865"), objConnector.Settings.PERS_SONST_Land, "DropDown", vlPersFields, "BESUCHLAND", "", modLanguage.GetCultureString("000866")))

                    ' The flag is True for CategoryModel 0 only.
                    bolPersons_isEnabled = (objConnector.Settings.CategoryModel = 0)
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Kategorie", strCultureKey, modLanguage.GetCultureString("000867"), objConnector.Settings.PERS_Kategorie, "DropDown", vlPersFields, "KATEGORIE", "", modLanguage.GetCultureString("000868"), bolPersons_isEnabled))
                    ' The assistant and user-field rows suggest no column. The four user fields
                    ' share caption key 000873 with the number appended, and they share the
                    ' description key 000874.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_AssistentName", strCultureKey, modLanguage.GetCultureString("000869"), objConnector.Settings.PERS_AssistentName, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000870")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_AssistentTel", strCultureKey, modLanguage.GetCultureString("000871"), objConnector.Settings.PERS_AssistentTel, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000872")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Userfield1", strCultureKey, modLanguage.GetCultureString("000873") & " 1", objConnector.Settings.PERS_Userfield1, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000874")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Userfield2", strCultureKey, modLanguage.GetCultureString("000873") & " 2", objConnector.Settings.PERS_Userfield2, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000874")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Userfield3", strCultureKey, modLanguage.GetCultureString("000873") & " 3", objConnector.Settings.PERS_Userfield3, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000874")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_Userfield4", strCultureKey, modLanguage.GetCultureString("000873") & " 4", objConnector.Settings.PERS_Userfield4, "DropDown", vlPersFields, "", "", modLanguage.GetCultureString("000874")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_ErfDat", strCultureKey, modLanguage.GetCultureString("000746"), objConnector.Settings.PERS_ErfDat, "DropDown", vlPersFields, "ERFDAT", "", modLanguage.GetCultureString("000747"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_ErfUser", strCultureKey, modLanguage.GetCultureString("000748"), objConnector.Settings.PERS_ErfUser, "DropDown", vlPersFields, "ERFUSER", "", modLanguage.GetCultureString("000749"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_LastDat", strCultureKey, modLanguage.GetCultureString("000750"), objConnector.Settings.PERS_LastDat, "DropDown", vlPersFields, "LASTDAT", "", modLanguage.GetCultureString("000751"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_LastUser", strCultureKey, modLanguage.GetCultureString("000752"), objConnector.Settings.PERS_LastUser, "DropDown", vlPersFields, "LASTUSER", "", modLanguage.GetCultureString("000753"), , , True))
                    ' PERS_SID_Firma uses caption key 000742. Every row that points to a firm
                    ' record uses that key, among them CategoryAssRECID_A, KOMM_SID_Firma,
                    ' LINK_FIRMID and zVERT_SID_Firma.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_SID_Firma", strCultureKey, modLanguage.GetCultureString("000742"), objConnector.Settings.PERS_SID_Firma, "DropDown", vlPersFields, "RECID_FIRMEN", "", modLanguage.GetCultureString("000875"), , , True))
                    ' PERS_REL_Emp leaves the flag position empty and passes False as the last
                    ' argument, where most of its neighbours pass True.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_REL_Emp", strCultureKey, modLanguage.GetCultureString("000876"), objConnector.Settings.PERS_REL_Emp, "DropDown", vlPersFields, "CRMUSERNAME", "", modLanguage.GetCultureString("000877"), , , False))

                    '20130910
                    bolPersons_isEnabled = (objConnector.Settings.CategoryModel <> 1)
                    ' With CategoryModel 1 the person LASTKAT row gets a False flag. Before that
                    ' row is added, its caption, its description, the configured column, the
                    ' person table and the full field list of vlPersFields are written to the log
                    ' at info level.
                    If bolPersons_isEnabled = False Then
                        ' Each logging call gets the class and method names by reflection and
                        ' passes the managed thread id as text. The five calls in this block
                        ' differ only in their message.
                        Call objLogger.Write("P_K, Field Caption: " & modLanguage.GetCultureString("001107"), Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Call objLogger.Write("P_K, Field Description: " & modLanguage.GetCultureString("001108"), Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        ' The configured LASTKAT column and the person table are logged as stored,
                        ' so an empty setting shows as nothing after its label.
                        Call objLogger.Write("P_K, Database Field: " & objConnector.Settings.PERS_LastCat, Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        Call objLogger.Write("P_K, Database Table: " & objConnector.Settings.Table_PERSONEN, Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                        Dim lstItemInhalt As String = String.Empty

                        ' Each field goes on its own line with a trailing line feed, so fields A
                        ' and B give "A", LF, "B", LF. An empty field list logs an empty string.
                        For Each svListItem As Infragistics.Win.ValueListItem In vlPersFields.ValueListItems
                            lstItemInhalt = lstItemInhalt & svListItem.ToString & vbLf
                        Next

                        ' The collected text, trailing line feed included, is logged as one
                        ' message after its label.
                        Call objLogger.Write("P_K, Table Fields: " & lstItemInhalt, Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                    End If

                    ' This row uses the same person field list as the rows above, with its flag
                    ' taken from CategoryModel <> 1.
                    .Add(New clsPropertyGrid.PropertyGridEntry("PERS_LASTKAT", strCultureKey, modLanguage.GetCultureString("001107"), objConnector.Settings.PERS_LastCat, "DropDown", vlPersFields, "LASTKAT", "", modLanguage.GetCultureString("001108"), bolPersons_isEnabled, , True))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000878")
                    ' The firm section mirrors the person section. Every column comes from
                    ' vlFirmFields, which was read for the Table_FIRMEN value stored at load time.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_FIRMEN", strCultureKey, modLanguage.GetCultureString("000879"), objConnector.Settings.Table_FIRMEN, "DropDown", vlDbTables, "FIRMEN", "", modLanguage.GetCultureString("000880"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_SID", strCultureKey, "ID", objConnector.Settings.FIRM_SID, "DropDown", vlFirmFields, "SID_FIRMEN", "", modLanguage.GetCultureString("000881"), , , True))

                    '20171107
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Kennung", strCultureKey, modLanguage.GetCultureString("001141"), objConnector.Settings.FIRM_Kennung, "DropDown", vlFirmFields, "KUNDENNUMM", "", modLanguage.GetCultureString("001143")))

                    ' The three name rows share caption key 000268, with " 2" and " 3" appended
                    ' for the second and third. Their defaults are FIRMA, FIRMA2 and FIRMA3.
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Firma1", strCultureKey, modLanguage.GetCultureString("000268"), objConnector.Settings.FIRM_Firma1, "DropDown", vlFirmFields, "FIRMA", "", modLanguage.GetCultureString("000882"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Firma2", strCultureKey, modLanguage.GetCultureString("000268") & " 2", objConnector.Settings.FIRM_Firma2, "DropDown", vlFirmFields, "FIRMA2", "", modLanguage.GetCultureString("000883")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Firma3", strCultureKey, modLanguage.GetCultureString("000268") & " 3", objConnector.Settings.FIRM_Firma3, "DropDown", vlFirmFields, "FIRMA3", "", modLanguage.GetCultureString("000884")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Strasse", strCultureKey, modLanguage.GetCultureString("000885"), objConnector.Settings.FIRM_Strasse, "DropDown", vlFirmFields, "STRASSE", "", modLanguage.GetCultureString("000886")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Postfach", strCultureKey, modLanguage.GetCultureString("000887"), objConnector.Settings.FIRM_Postfach, "DropDown", vlFirmFields, "POSTFACH", "", modLanguage.GetCultureString("000888")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_PLZ", strCultureKey, modLanguage.GetCultureString("000889"), objConnector.Settings.FIRM_PLZ, "DropDown", vlFirmFields, "PLZZ", "", modLanguage.GetCultureString("000890")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Ort", strCultureKey, modLanguage.GetCultureString("000891"), objConnector.Settings.FIRM_Ort, "DropDown", vlFirmFields, "ORT", "", modLanguage.GetCultureString("000892")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Bundesland", strCultureKey, modLanguage.GetCultureString("000893"), objConnector.Settings.FIRM_Bundesland, "DropDown", vlFirmFields, "BUNDESLAND", "", modLanguage.GetCultureString("000894")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Land", strCultureKey, modLanguage.GetCultureString("000895"), objConnector.Settings.FIRM_Land, "DropDown", vlFirmFields, "LAND", "", modLanguage.GetCultureString("000896")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Telefon1", strCultureKey, modLanguage.GetCultureString("000897"), objConnector.Settings.FIRM_Telefon1, "DropDown", vlFirmFields, "TELEFON1", "", modLanguage.GetCultureString("000898")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Telefon2", strCultureKey, modLanguage.GetCultureString("000899"), objConnector.Settings.FIRM_Telefon2, "DropDown", vlFirmFields, "TELEFON2", "", modLanguage.GetCultureString("000900")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Telefax1", strCultureKey, modLanguage.GetCultureString("000901"), objConnector.Settings.FIRM_Telefax1, "DropDown", vlFirmFields, "TELEFAX1", "", modLanguage.GetCultureString("000902")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Mail", strCultureKey, modLanguage.GetCultureString("000765"), objConnector.Settings.FIRM_Mail, "DropDown", vlFirmFields, "EMAIL1", "", modLanguage.GetCultureString("000903"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Web", strCultureKey, modLanguage.GetCultureString("000904"), objConnector.Settings.FIRM_Web, "DropDown", vlFirmFields, "INTERNET", "", modLanguage.GetCultureString("000905")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Bemerkung", strCultureKey, modLanguage.GetCultureString("000819"), objConnector.Settings.FIRM_Bemerkung, "DropDown", vlFirmFields, "BEMERKUNG", "", modLanguage.GetCultureString("000906")))

                    ' The flag is True for CategoryModel 1 only, the reverse of PERS_Kategorie.
                    bolFirms_isEnabled = (objConnector.Settings.CategoryModel = 1)
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Kategorie", strCultureKey, modLanguage.GetCultureString("000867"), objConnector.Settings.FIRM_Kategorie, "DropDown", vlFirmFields, "KATEGORIE", "", modLanguage.GetCultureString("000907"), bolFirms_isEnabled))

                    '20110831
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_Number", strCultureKey, modLanguage.GetCultureString("001101"), objConnector.Settings.FIRM_Number, "DropDown", vlFirmFields, "KUNDENNUMM", "", modLanguage.GetCultureString("001102")))

                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_ErfDat", strCultureKey, modLanguage.GetCultureString("000746"), objConnector.Settings.FIRM_ErfDat, "DropDown", vlFirmFields, "ERFDAT", "", modLanguage.GetCultureString("000747"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_ErfUser", strCultureKey, modLanguage.GetCultureString("000748"), objConnector.Settings.FIRM_ErfUser, "DropDown", vlFirmFields, "ERFUSER", "", modLanguage.GetCultureString("000749"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_LastDat", strCultureKey, modLanguage.GetCultureString("000750"), objConnector.Settings.FIRM_LastDat, "DropDown", vlFirmFields, "LASTDAT", "", modLanguage.GetCultureString("000751"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_LastUser", strCultureKey, modLanguage.GetCultureString("000752"), objConnector.Settings.FIRM_LastUser, "DropDown", vlFirmFields, "LASTUSER", "", modLanguage.GetCultureString("000753"), , , True))
                    ' FIRM_REL_Emp passes False in the flag position and nothing after it, whereas
                    ' PERS_REL_Emp passes its False as the last argument.
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_REL_Emp", strCultureKey, modLanguage.GetCultureString("000876"), objConnector.Settings.FIRM_REL_Emp, "DropDown", vlFirmFields, "CRMUSERNAME", "", modLanguage.GetCultureString("000908"), False))

                    '20130910
                    bolFirms_isEnabled = (objConnector.Settings.CategoryModel <> 1)
                    ' The flag follows CategoryModel <> 1, like the person and communication
                    ' LASTKAT rows.
                    .Add(New clsPropertyGrid.PropertyGridEntry("FIRM_LASTKAT", strCultureKey, modLanguage.GetCultureString("001107"), objConnector.Settings.FIRM_LastCat, "DropDown", vlFirmFields, "LASTKAT", "", modLanguage.GetCultureString("001108"), bolFirms_isEnabled, , True))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("000909")
                    ' Every column in the communication section comes from vlKommFields, which was
                    ' read for the Table_KOMMUNIKATION value stored when the load began.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_KOMMUNIKATION", strCultureKey, modLanguage.GetCultureString("000910"), objConnector.Settings.Table_KOMMUNIKATION, "DropDown", vlDbTables, "KOMMUNIKATION", "", modLanguage.GetCultureString("000911"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID", strCultureKey, "ID", objConnector.Settings.KOMM_SID, "DropDown", vlKommFields, "SID_KOMMUNIKATION", "", modLanguage.GetCultureString("000912"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Beginn", strCultureKey, modLanguage.GetCultureString("000913"), objConnector.Settings.KOMM_Beginn, "DropDown", vlKommFields, "BEGINN", "", modLanguage.GetCultureString("000914"), , , True))
                    ' Start and end each have a date row and an hour row, defaulting to BEGINN and
                    ' BEGINN_STD, and to ENDE and ENDE_STD.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_BeginnStd", strCultureKey, modLanguage.GetCultureString("000915"), objConnector.Settings.KOMM_BeginnStd, "DropDown", vlKommFields, "BEGINN_STD", "", modLanguage.GetCultureString("000916")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Ende", strCultureKey, modLanguage.GetCultureString("000917"), objConnector.Settings.KOMM_Ende, "DropDown", vlKommFields, "ENDE", "", modLanguage.GetCultureString("000918")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_EndeStd", strCultureKey, modLanguage.GetCultureString("000919"), objConnector.Settings.KOMM_EndeStd, "DropDown", vlKommFields, "ENDE_STD", "", modLanguage.GetCultureString("000920")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Betreff", strCultureKey, modLanguage.GetCultureString("000921"), objConnector.Settings.KOMM_Betreff, "DropDown", vlKommFields, "BETREFF", "", modLanguage.GetCultureString("000922"), , , True))

                    ' KOMM_Beginn2 suggests no column. The two completion rows that follow default
                    ' to FERTIGSTEllUNG and MIT_ERLEDIGT.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Beginn2", strCultureKey, modLanguage.GetCultureString("000923"), objConnector.Settings.KOMM_Beginn2, "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000924")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Fertig", strCultureKey, modLanguage.GetCultureString("000927"), objConnector.Settings.KOMM_Fertig, "DropDown", vlKommFields, "FERTIGSTEllUNG", "", modLanguage.GetCultureString("000928")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_ErledigtVon", strCultureKey, modLanguage.GetCultureString("000929"), objConnector.Settings.KOMM_ErledigtVon, "DropDown", vlKommFields, "MIT_ERLEDIGT", "", modLanguage.GetCultureString("000930")))

                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Bemerkung", strCultureKey, modLanguage.GetCultureString("000819"), objConnector.Settings.KOMM_Bemerkung, "DropDown", vlKommFields, "BEMERKUNG", "", modLanguage.GetCultureString("000931")))

                    ' The type, direction, priority and status columns default to RECID_TYP,
                    ' RECID_RICHTUNGEN, PRIO and STATUS. These match the defaults chosen in the
                    ' type, direction, priority and status sections above.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Typ", strCultureKey, modLanguage.GetCultureString("000932"), objConnector.Settings.KOMM_Typ, "DropDown", vlKommFields, "RECID_TYP", "", modLanguage.GetCultureString("000933"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Dir", strCultureKey, modLanguage.GetCultureString("000934"), objConnector.Settings.KOMM_Dir, "DropDown", vlKommFields, "RECID_RICHTUNGEN", "", modLanguage.GetCultureString("000935"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Prio", strCultureKey, modLanguage.GetCultureString("000936"), objConnector.Settings.KOMM_Prio, "DropDown", vlKommFields, "PRIO", "", modLanguage.GetCultureString("000937"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Status", strCultureKey, modLanguage.GetCultureString("000938"), objConnector.Settings.KOMM_Status, "DropDown", vlKommFields, "STATUS", "", modLanguage.GetCultureString("000939"), , , True))

                    ' Communication categories follow the firm rule: the flag is True for model 1.
                    bolCategories_isEnabled = (objConnector.Settings.CategoryModel = 1)
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Kategorie", strCultureKey, modLanguage.GetCultureString("000867"), objConnector.Settings.KOMM_Kategorie, "DropDown", vlKommFields, "KATEGORIE", "", modLanguage.GetCultureString("000940"), bolCategories_isEnabled))

                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Anhang", strCultureKey, modLanguage.GetCultureString("000941"), objConnector.Settings.KOMM_Anhang, "DropDown", vlKommFields, "ANHANG", "", modLanguage.GetCultureString("000942")))

                    '20110906
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_AnzahlAnhaenge", strCultureKey, modLanguage.GetCultureString("001072"), objConnector.Settings.KOMM_AnzahlAnhaenge, "DropDown", vlKommFields, "ANZAHL_ANHAENGE", "", modLanguage.GetCultureString("001073")))

                    'NEU 2080325
                    bolDirection_isEnabled = (objConnector.Settings.MeetingSupport = 0)

                    ' Both participant rows get True when MeetingSupport is 0, the first key of
                    ' vlMeetingsView. Both pass False as the last argument and default to
                    ' OL_TN_ERF and OL_TN_OPT.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Tn_Erf", strCultureKey, modLanguage.GetCultureString("000943"), objConnector.Settings.KOMM_Tn_Erf, "DropDown", vlKommFields, "OL_TN_ERF", "", modLanguage.GetCultureString("000944"), bolDirection_isEnabled, , False))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Tn_Opt", strCultureKey, modLanguage.GetCultureString("000945"), objConnector.Settings.KOMM_Tn_Opt, "DropDown", vlKommFields, "OL_TN_OPT", "", modLanguage.GetCultureString("000946"), bolDirection_isEnabled, , False))
                    'NEU 2080325 - ENDE

                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Pfad", strCultureKey, modLanguage.GetCultureString("000947"), objConnector.Settings.KOMM_Pfad, "DropDown", vlKommFields, "PFAD", "", modLanguage.GetCultureString("000948"), Not (IsFileDumpUsed()), , True))
                    ' KOMM_BLOB and KOMM_Datei share the inverse of IsBLOBUsed(), while KOMM_Pfad
                    ' above uses the inverse of IsFileDumpUsed(). Both helpers are called while
                    ' the row list is being built.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_BLOB", strCultureKey, modLanguage.GetCultureString("000949"), objConnector.Settings.KOMM_BLOB, "DropDown", vlKommFields, "BLOB", "", modLanguage.GetCultureString("000950"), Not (IsBLOBUsed()), , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Datei", strCultureKey, modLanguage.GetCultureString("000951"), objConnector.Settings.KOMM_Datei, "DropDown", vlKommFields, "DATEI", "", modLanguage.GetCultureString("000952"), Not (IsBLOBUsed()), , True))

                    ' KOMM_Ort passes a constant False flag and suggests no column.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_Ort", strCultureKey, modLanguage.GetCultureString("000891"), objConnector.Settings.KOMM_Ort, "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000953"), False))

                    ' The firm and person reference rows default to RECID_FIRMEN and
                    ' RECID_PERSONEN, the same defaults as the association and distribution list
                    ' tables use.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Firma", strCultureKey, modLanguage.GetCultureString("000742"), objConnector.Settings.KOMM_SID_Firma, "DropDown", vlKommFields, "RECID_FIRMEN", "", modLanguage.GetCultureString("000954"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Pers", strCultureKey, modLanguage.GetCultureString("000744"), objConnector.Settings.KOMM_SID_Pers, "DropDown", vlKommFields, "RECID_PERSONEN", "", modLanguage.GetCultureString("000955"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_REL_Emp", strCultureKey, modLanguage.GetCultureString("000876"), objConnector.Settings.KOMM_REL_Emp, "DropDown", vlKommFields, "CRMUSERNAME", "", modLanguage.GetCultureString("000956"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_REL_Deleg", strCultureKey, modLanguage.GetCultureString("000957"), objConnector.Settings.KOMM_REL_Deleg, "DropDown", vlKommFields, "CRMUSERNAME_DELEGIERT", "", modLanguage.GetCultureString("000958"), False))

                    ' This is the setting that the MailTasks_AskOnDump row in the general section
                    ' tests for emptiness. Here the row passes a constant False flag, as
                    ' KOMM_REL_Deleg above does.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_RECID_KOMM", strCultureKey, modLanguage.GetCultureString("000959"), objConnector.Settings.KOMM_RECID_KOMM, "DropDown", vlKommFields, "RECID_KOMMUNIKATION", "", modLanguage.GetCultureString("000960"), False))

                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_ErfDat", strCultureKey, modLanguage.GetCultureString("000746"), objConnector.Settings.KOMM_ErfDat, "DropDown", vlKommFields, "ERFDAT", "", modLanguage.GetCultureString("000747"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_ErfUser", strCultureKey, modLanguage.GetCultureString("000748"), objConnector.Settings.KOMM_ErfUser, "DropDown", vlKommFields, "ERFUSER", "", modLanguage.GetCultureString("000749"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_LastDat", strCultureKey, modLanguage.GetCultureString("000750"), objConnector.Settings.KOMM_LastDat, "DropDown", vlKommFields, "LASTDAT", "", modLanguage.GetCultureString("000751"), , , True))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_LastUser", strCultureKey, modLanguage.GetCultureString("000752"), objConnector.Settings.KOMM_LastUser, "DropDown", vlKommFields, "LASTUSER", "", modLanguage.GetCultureString("000753"), , , True))

                    '20130910
                    bolCategories_isEnabled = (objConnector.Settings.CategoryModel <> 1)
                    ' The flag follows CategoryModel <> 1, like the person and firm LASTKAT rows.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_LASTKAT", strCultureKey, modLanguage.GetCultureString("001107"), objConnector.Settings.KOMM_LastCat, "DropDown", vlKommFields, "LASTKAT", "", modLanguage.GetCultureString("001108"), bolCategories_isEnabled, , True))

                    'IXSID
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link1", strCultureKey, modLanguage.GetCultureString("000961") & " 1", objConnector.Settings.KOMM_SID_Link(1), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000963"))))
                    ' Each link row's caption is key 000961 plus the link number. Its description
                    ' is key 000962 with "@index" replaced by a separate localized string per
                    ' link: keys 000963 to 000972 for links 1 to 10.
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link2", strCultureKey, modLanguage.GetCultureString("000961") & " 2", objConnector.Settings.KOMM_SID_Link(2), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000964"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link3", strCultureKey, modLanguage.GetCultureString("000961") & " 3", objConnector.Settings.KOMM_SID_Link(3), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000965"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link4", strCultureKey, modLanguage.GetCultureString("000961") & " 4", objConnector.Settings.KOMM_SID_Link(4), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000966"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link5", strCultureKey, modLanguage.GetCultureString("000961") & " 5", objConnector.Settings.KOMM_SID_Link(5), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000967"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link6", strCultureKey, modLanguage.GetCultureString("000961") & " 6", objConnector.Settings.KOMM_SID_Link(6), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000968"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link7", strCultureKey, modLanguage.GetCultureString("000961") & " 7", objConnector.Settings.KOMM_SID_Link(7), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000969"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link8", strCultureKey, modLanguage.GetCultureString("000961") & " 8", objConnector.Settings.KOMM_SID_Link(8), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000970"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link9", strCultureKey, modLanguage.GetCultureString("000961") & " 9", objConnector.Settings.KOMM_SID_Link(9), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000971"))))
                    .Add(New clsPropertyGrid.PropertyGridEntry("KOMM_SID_Link10", strCultureKey, modLanguage.GetCultureString("000961") & " 10", objConnector.Settings.KOMM_SID_Link(10), "DropDown", vlKommFields, "", "", modLanguage.GetCultureString("000962").Replace("@index", modLanguage.GetCultureString("000972"))))

                    ' The link sections are added only when the per-link field arrays exist. Row
                    ' keys are the base name plus the link number, e.g. cRM_LinkView3. The Info
                    ' rows put an underscore before the number, so link 1 gives LINK_Info1_1 and
                    ' link 10 gives LINK_Info1_10.
                    If vlLinkMainFields IsNot Nothing Then
                        ' Each pass builds one section of eighteen rows for link i: twelve
                        ' main-table rows, four sub-table rows and the firm and person ID rows.
                        ' The ten passes add 180 rows in all.
                        For i As Integer = 1 To 10

                            ' li_str is appended to every row key and replaces "@index" in the
                            ' section caption. Link 3, for example, builds keys such as
                            ' LINK_Model3 and a caption containing 3.
                            Dim li_str As String = i.ToString

                            ' The flag is True while link i has no communication column
                            ' (KOMM_SID_Link(i) is empty), and the main-table rows of this link
                            ' use it.
                            bolDirection_isEnabled = (objConnector.Settings.KOMM_SID_Link(i).Length = 0)

                            'XID
                            'MainLink
                            strCultureKey = modLanguage.GetCultureString("000973").Replace("@index", li_str) 'Link "
                            ' All eighteen rows of link i are added under this one section
                            ' caption, so the main, sub and ID groups of a link stay together.
                            .Add(New clsPropertyGrid.PropertyGridEntry("cRM_LinkView" & li_str, strCultureKey, modLanguage.GetCultureString("000974"), objConnector.Settings.cRM_LinkView(i), "DropDown", vlcRMViews, "", "", modLanguage.GetCultureString("000975"), bolDirection_isEnabled, , True))
                            ' The plural and singular names are free text of type "String" with
                            ' empty defaults.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Name_Plural" & li_str, strCultureKey, modLanguage.GetCultureString("000976"), objConnector.Settings.LINK_Name_Plural(i), "String", , "", "", modLanguage.GetCultureString("000977"), bolDirection_isEnabled, , True))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Name_Singular" & li_str, strCultureKey, modLanguage.GetCultureString("000978"), objConnector.Settings.LINK_Name_Singular(i), "String", , "", "", modLanguage.GetCultureString("000979"), bolDirection_isEnabled, , True))
                            ' The default pattern matches "[X:" followed by characters other than
                            ' "[" and then a closing "]". The group captures the text in between:
                            ' in "Re: [X:4711] offer" it captures 4711.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Pattern" & li_str, strCultureKey, modLanguage.GetCultureString("000980"), objConnector.Settings.LINK_Pattern(i), "String", , "\[X:([^\[]+)\]", "", modLanguage.GetCultureString("000981"), bolDirection_isEnabled, , True))

                            ' This is the same LINK_Model setting the loop at the top used to
                            ' choose the table for vlLinkIDFields. Changing it in the grid does
                            ' not rebuild that list during this load.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Model" & li_str, strCultureKey, modLanguage.GetCultureString("000982"), objConnector.Settings.LINK_Model(i), "DropDown", vlLinkModel, 0, "", modLanguage.GetCultureString("000983"), bolDirection_isEnabled, , True))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Main_Table" & li_str, strCultureKey, modLanguage.GetCultureString("000984"), objConnector.Settings.LINK_Main_Table(i), "DropDown", vlDbTables, "", "", modLanguage.GetCultureString("000985"), bolDirection_isEnabled, , True))
                            ' The main-table rows choose from vlLinkMainFields(i), which is filled
                            ' only when LINK_Main_Table(i) was set at load time.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Main_ID" & li_str, strCultureKey, "ID", objConnector.Settings.LINK_Main_ID(i), "DropDown", vlLinkMainFields(i), "", "", modLanguage.GetCultureString("000986"), bolDirection_isEnabled, , True))

                            ' The identifier, the three info rows and the complete row all pick
                            ' from the same main-table list as LINK_Main_ID.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Identifier" & li_str, strCultureKey, modLanguage.GetCultureString("000987"), objConnector.Settings.LINK_Identifier(i), "DropDown", vlLinkMainFields(i), "", "", modLanguage.GetCultureString("000988"), bolDirection_isEnabled, , True))

                            ' The four rows from Info1 to Complete pass False as the last
                            ' argument, where the other main-table rows pass True. Info2 and Info3
                            ' share the description key 000991.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Info1_" & li_str, strCultureKey, modLanguage.GetCultureString("000989") & " 1", objConnector.Settings.LINK_Info1(i), "DropDown", vlLinkMainFields(i), "", "", modLanguage.GetCultureString("000990"), bolDirection_isEnabled, , False))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Info2_" & li_str, strCultureKey, modLanguage.GetCultureString("000989") & " 2", objConnector.Settings.LINK_Info2(i), "DropDown", vlLinkMainFields(i), "", "", modLanguage.GetCultureString("000991"), bolDirection_isEnabled, , False))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Info3_" & li_str, strCultureKey, modLanguage.GetCultureString("000989") & " 3", objConnector.Settings.LINK_Info3(i), "DropDown", vlLinkMainFields(i), "", "", modLanguage.GetCultureString("000991"), bolDirection_isEnabled, , False))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Complete" & li_str, strCultureKey, modLanguage.GetCultureString("000992"), objConnector.Settings.LINK_Complete(i), "DropDown", vlLinkMainFields(i), "", "", modLanguage.GetCultureString("000993"), bolDirection_isEnabled, , False))

                            'XID
                            'Sub
                            bolDirection_isEnabled = IIf(objConnector.Settings.KOMM_SID_Link(i).Length = 0, True, (objConnector.Settings.LINK_Model(i) = 0))
                            ' IIf evaluates both arguments and returns an Object, which is
                            ' converted to Boolean here. With no communication column for link i
                            ' the flag is True; otherwise it is True only for model 0. For
                            ' example, KOMM_SID_Link(i) "X" with model 1 gives False, and with
                            ' model 0 gives True.
                            .Add(New clsPropertyGrid.PropertyGridEntry("cRM_LinkSubView" & li_str, strCultureKey, modLanguage.GetCultureString("000994"), objConnector.Settings.cRM_LinkSubView(i), "DropDown", vlcRMViews, "", "", modLanguage.GetCultureString("000995"), bolDirection_isEnabled, , True))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Sub_Table" & li_str, strCultureKey, modLanguage.GetCultureString("000996"), objConnector.Settings.LINK_Sub_Table(i), "DropDown", vlDbTables, "", "", modLanguage.GetCultureString("000997"), bolDirection_isEnabled, , True))
                            ' The sub ID rows pick from vlLinkSubFields(i), which is filled only
                            ' when LINK_Sub_Table(i) was set when this load started.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Sub_ID" & li_str, strCultureKey, "ID", objConnector.Settings.LINK_Sub_ID(i), "DropDown", vlLinkSubFields(i), "", "", modLanguage.GetCultureString("000998"), bolDirection_isEnabled, , True))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_Sub_MAINID" & li_str, strCultureKey, modLanguage.GetCultureString("000999"), objConnector.Settings.LINK_Sub_MAINID(i), "DropDown", vlLinkSubFields(i), "", "", modLanguage.GetCultureString("001000"), bolDirection_isEnabled, , True))

                            'XID 20130212
                            bolDirection_isEnabled = (objConnector.Settings.KOMM_SID_Link(i).Length = 0)
                            ' The firm and person ID rows return to the plain flag of the
                            ' main-table rows. They pick from vlLinkIDFields(i), whose source
                            ' table the link model chose; with a model other than 0 or 1, that
                            ' list keeps whatever it held before.
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_FIRMID" & li_str, strCultureKey, modLanguage.GetCultureString("000742"), objConnector.Settings.LINK_FIRMID(i), "DropDown", vlLinkIDFields(i), "", "", modLanguage.GetCultureString("001001"), bolDirection_isEnabled, , True))
                            .Add(New clsPropertyGrid.PropertyGridEntry("LINK_PERSID" & li_str, strCultureKey, modLanguage.GetCultureString("000744"), objConnector.Settings.LINK_PERSID(i), "DropDown", vlLinkIDFields(i), "", "", modLanguage.GetCultureString("001002"), bolDirection_isEnabled, , True))

                        Next
                    End If

                    '20091203
                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("001018")
                    ' The distribution list rows pass no flag and nothing after the description.
                    ' The DistributionView row in the view section, by contrast, is flagged on an
                    ' empty Table_VERTEILER.
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_VERTEILER", strCultureKey, modLanguage.GetCultureString("001019"), objConnector.Settings.Table_VERTEILER, "DropDown", vlDbTables, "VERTEILER", "", modLanguage.GetCultureString("001020")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("VERT_SID", strCultureKey, "ID", objConnector.Settings.VERT_SID, "DropDown", vlVertFields, "SID_VERTEILER", "", modLanguage.GetCultureString("001021")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("VERT_Name", strCultureKey, modLanguage.GetCultureString("000676"), objConnector.Settings.VERT_Name, "DropDown", vlVertFields, "VERTEILERBEZEICHNUNG", "", modLanguage.GetCultureString("001022")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("VERT_ErfDat", strCultureKey, modLanguage.GetCultureString("000746"), objConnector.Settings.VERT_ErfDat, "DropDown", vlVertFields, "ERFDAT", "", modLanguage.GetCultureString("000747")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("VERT_ErfUser", strCultureKey, modLanguage.GetCultureString("000748"), objConnector.Settings.VERT_ErfUser, "DropDown", vlVertFields, "ERFUSER", "", modLanguage.GetCultureString("000749")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("VERT_LastDat", strCultureKey, modLanguage.GetCultureString("000750"), objConnector.Settings.VERT_LastDat, "DropDown", vlVertFields, "LASTDAT", "", modLanguage.GetCultureString("000751")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("VERT_LastUser", strCultureKey, modLanguage.GetCultureString("000752"), objConnector.Settings.VERT_LastUser, "DropDown", vlVertFields, "LASTUSER", "", modLanguage.GetCultureString("000753")))

                    '------------------------------

                    strCultureKey = modLanguage.GetCultureString("001023")
                    .Add(New clsPropertyGrid.PropertyGridEntry("Table_zVERTEILER", strCultureKey, modLanguage.GetCultureString("001024"), objConnector.Settings.Table_zVERTEILER, "DropDown", vlDbTables, "zVERTEILER", "", modLanguage.GetCultureString("001025")))
                    ' The association rows point at the distribution list, the firm and the person
                    ' through RECID_VERTEILER, RECID_FIRMEN and RECID_PERSONEN.
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_SID", strCultureKey, "ID", objConnector.Settings.zVERT_SID, "DropDown", vlVertAssFields, "SID_zVERTEILER", "", modLanguage.GetCultureString("001026")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_RECID_Vert", strCultureKey, modLanguage.GetCultureString("001027"), objConnector.Settings.zVERT_RECID_Vert, "DropDown", vlVertAssFields, "RECID_VERTEILER", "", modLanguage.GetCultureString("001028")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_SID_Firma", strCultureKey, modLanguage.GetCultureString("000742"), objConnector.Settings.zVERT_SID_Firma, "DropDown", vlVertAssFields, "RECID_FIRMEN", "", modLanguage.GetCultureString("001029")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_SID_Pers", strCultureKey, modLanguage.GetCultureString("000744"), objConnector.Settings.zVERT_SID_Pers, "DropDown", vlVertAssFields, "RECID_PERSONEN", "", modLanguage.GetCultureString("001030")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_ErfDat", strCultureKey, modLanguage.GetCultureString("000746"), objConnector.Settings.zVERT_ErfDat, "DropDown", vlVertAssFields, "ERFDAT", "", modLanguage.GetCultureString("000747")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_ErfUser", strCultureKey, modLanguage.GetCultureString("000748"), objConnector.Settings.zVERT_ErfUser, "DropDown", vlVertAssFields, "ERFUSER", "", modLanguage.GetCultureString("000749")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_LastDat", strCultureKey, modLanguage.GetCultureString("000750"), objConnector.Settings.zVERT_LastDat, "DropDown", vlVertAssFields, "LASTDAT", "", modLanguage.GetCultureString("000751")))
                    .Add(New clsPropertyGrid.PropertyGridEntry("zVERT_LastUser", strCultureKey, modLanguage.GetCultureString("000752"), objConnector.Settings.zVERT_LastUser, "DropDown", vlVertAssFields, "LASTUSER", "", modLanguage.GetCultureString("000753")))

                    bolMailAddress_isEnabled = False

                End If

                '### TABELLENEINSTELLUNGEN
            End With

            If dlgWaitForOpts IsNot Nothing Then
                dlgWaitForOpts.Percent = 97
            End If

            ' The list is passed over only after every row is built. An exception anywhere above
            ' skips this call, so the grid receives none of the rows from this load.
            objPropertyGrid.LoadOptions(objOptionsList)

            ' 98 is the last percentage this method sets, and it is reached only when LoadOptions
            ' returned without an exception.
            If dlgWaitForOpts IsNot Nothing Then
                dlgWaitForOpts.Percent = 98
            End If

        Catch ex As Exception
            ' The exception is logged and not rethrown. The caller sees a normal return, and the
            ' wait dialog stays at the last percentage reached.
            Call objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

    End Sub

#End Region

#End Region


End Class
