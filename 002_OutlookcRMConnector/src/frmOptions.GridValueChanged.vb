' Handles each ValueChanged event of objPropertyGrid by copying the edited value, keyed by its
' string ID, into the matching field of objConnector.Settings. For some IDs it also sets the Item
' flags of dependent grid entries, so that related options follow the choice. Edits to a table
' name pass the new table to Fill_FieldList, which rebuilds the matching value list, and edits to
' a name field call FillValues to reload a lookup list. Fixed IDs are matched by exact string,
' while numbered link entries that have no explicit case are split into a prefix and a slot number
' in the Case Else branch. Edits to data-model fields can clear DataModelChecked after asking the
' user, and a few edits set the form's bolBaseSettingsChanged flag.
Partial Public Class frmOptions
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' ID names the edited grid entry and NewValue carries its new value as Object. Most cases store
  ''' NewValue.ToString, so a value is kept as text unless the case converts it with CType, CInt or
  ''' IsNullOrNothing. Only one Select branch runs per event, so an ID with an explicit Case never
  ''' reaches the prefix parsing in Case Else.
  ''' </summary>
  Private Sub objPropertyGrid_ValueChanged(ByVal ID As String, ByVal NewValue As Object) Handles objPropertyGrid.ValueChanged
    ' While Resume Next is in force, a statement that raises a runtime error, such as ToString on
    ' a Nothing value or a failed CType conversion, is skipped and the next statement runs. A bad
    ' value therefore leaves that setting as it was instead of ending the event.
    On Error Resume Next

    ' Offers to reset the data-model check only when it is currently set and the ID belongs to one
    ' of the listed field groups. The LINK_Info prefix matches every LINK_Info1_n, LINK_Info2_n
    ' and LINK_Info3_n entry. And does not short-circuit, so every StartsWith call runs even when
    ' DataModelChecked is False.
    If objConnector.Settings.DataModelChecked And (ID.StartsWith("LINK_Info") Or ID.StartsWith("FIRM_") Or ID.StartsWith("PERS_") Or ID.StartsWith("KOMM_") Or ID.StartsWith("zVERT_") Or ID.StartsWith("Table_")) Then
      ' Answering Yes clears DataModelChecked, marks base settings as changed and hides
      ' btnForceTriggers. Answering No keeps the check, but the Select below still stores the
      ' edited value, because this prompt does not leave the method.
      If MyMsgBox(GetCultureString("001100"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GetCultureString("001098")) = Windows.Forms.DialogResult.Yes Then
        bolBaseSettingsChanged = True
        objConnector.Settings.DataModelChecked = False
        ' Hides the trigger button together with the cleared check, so it is not offered again
        ' until something else shows it.
        btnForceTriggers.Visible = False
      End If
    End If

    ' Case labels are compared as strings under the module's Option Compare setting. With the
    ' default binary compare, an ID that differs only in letter case falls through to Case Else.
    Select Case ID
      '== tab settings, group general
      Case "Language" : If objConnector.Settings.Language <> NewValue.ToString Then MyMsgBox(GetCultureString("001061"), MsgBoxStyle.Exclamation, GetCultureString("001060"))
        ' The single-line If above only guards the notice, which appears when the chosen language
        ' differs from the stored one. This line stores the value in both cases, so picking the
        ' same language again writes it back without a message.
        objConnector.Settings.Language = NewValue.ToString
      ' Checkbox-style options pass NewValue through IsNullOrNothing with False as the fallback
      ' argument before storing it, unlike the text fields further down that call
      ' NewValue.ToString directly.
      Case "MailBody_OptimizeRows" : objConnector.Settings.MailBody_OptimizeRows = IsNullOrNothing(NewValue, False)
      Case "AlwaysRefreshLetterAddress" : objConnector.Settings.AlwaysRefreshLetterAddress = IsNullOrNothing(NewValue, False)
      Case "OldLetterAddressFormat" : objConnector.Settings.OldLetterAddressFormat = IsNullOrNothing(NewValue, False)

      ' MeetingSupport is stored as an integer parsed from the value's text. KOMM_Tn_Erf and
      ' KOMM_Tn_Opt get an Item flag of True only when the new value equals 0: 0 gives True and 2
      ' gives False. Refresh redraws the grid so the changed flags show.
      Case "MeetingSupport" : objConnector.Settings.MeetingSupport = CType(NewValue.ToString, Integer)
        objPropertyGrid.Item("KOMM_Tn_Erf") = (NewValue = 0)
        objPropertyGrid.Item("KOMM_Tn_Opt") = (NewValue = 0)
        objPropertyGrid.Refresh()

      Case "FirstLinkOnly" : objConnector.Settings.FirstLinkOnly = NewValue.ToString

      ' bolTmp holds the inverse of the checkbox, so ContactDisplayName ends up equal to the
      ' checked state while the max-length and start/stop-char entries get the opposite flag.
      ' Checking the box stores True and sets both dependent flags to False.
      Case "DisplayContactName" : Dim bolTmp As Boolean = Not CBool(IsNullOrNothing(NewValue, False))
        objConnector.Settings.ContactDisplayName = Not bolTmp
        objPropertyGrid.Item("DisplayContactName_MaxLength") = bolTmp
        objPropertyGrid.Item("DisplayContactName_StartStopChars") = bolTmp

      ' Converted with CType to Integer. A non-numeric text makes the conversion fail, and the
      ' assignment is skipped under Resume Next.
      Case "DisplayContactName_MaxLength" : objConnector.Settings.ContactDisplayName_MaxLength = CType(NewValue, Integer)
      ' The value must begin with two different characters: the first becomes the start char and
      ' the second the stop char. For example "[]" stores '[' and ']', while "||" is refused by
      ' the Else branch.
      Case "DisplayContactName_StartStopChars" : If NewValue.ToString.Substring(0, 1) <> NewValue.ToString.Substring(1, 1) Then
          objConnector.Settings.ContactDisplayName_StartChar = NewValue.ToString.Substring(0, 1)
          objConnector.Settings.ContactDisplayName_StopChar = NewValue.ToString.Substring(1, 1)
        Else
          ' When a pair is refused, the stored start and stop chars stay unchanged, the user is
          ' warned, and SetValue writes "[]" back into the grid entry so it no longer shows the
          ' rejected text.
          MyMsgBox(GetCultureString("000501"), MsgBoxStyle.Exclamation Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, GetCultureString("000502"))
          objPropertyGrid.SetValue("DisplayContactName_StartStopChars", CStr("[]"))
        End If

      '== tab settings, group database
      Case "Db_RightsFunction" : objConnector.Settings.Db_RightsFunction = CType(NewValue, Integer)
      ' The interval is entered in seconds and stored in milliseconds, so 5 becomes 5000 and an
      ' empty entry falls back to 0 through IsNullOrNothing. This change also sets
      ' bolBaseSettingsChanged.
      Case "SQL_WatchInterval"
        objConnector.Settings.SQL_WatchInterval = CType(IsNullOrNothing(NewValue, 0), Integer) * 1000
        bolBaseSettingsChanged = True

      '== tab settings, group tooltipp
      Case "TooltippDelay" : Me.UltraToolTipManager1.InitialDelay = CType(IsNullOrNothing(NewValue, 0), Single) * 1000
        ' The delay is converted as Single before multiplying, so a fractional entry keeps its
        ' fraction: 1.5 seconds yields 1500. The setting is then read back from InitialDelay, so
        ' it stores the value the tooltip manager holds after the assignment.
        objConnector.Settings.TooltippDelay = Me.UltraToolTipManager1.InitialDelay
      ' The duration is converted as Integer before multiplying, so fractions are rounded to whole
      ' seconds first: 2.6 becomes 3 and then 3000. The value goes to AutoPopDelay first and is
      ' then copied into the setting.
      Case "TooltippDuration" : Me.UltraToolTipManager1.AutoPopDelay = CType(IsNullOrNothing(NewValue, 0), Integer) * 1000
        objConnector.Settings.TooltippDuration = Me.UltraToolTipManager1.AutoPopDelay

      '== tab settings, group logging
      Case "MaxEventRepeats" : objConnector.Settings.MaxEventRepeats = CType(IsNullOrNothing(NewValue, 0), Integer)
        ' MaxEventRepeats marks base settings as changed. MaxSaveMailRepeats, on the next case, is
        ' stored the same way but leaves that flag alone.
        bolBaseSettingsChanged = True
      Case "MaxSaveMailRepeats" : objConnector.Settings.MaxSaveMailRepeats = CType(IsNullOrNothing(NewValue, 0), Integer)

      '== tab settings, group Auto_InspectorPane
      Case "Auto_InspectorPane" : objConnector.Settings.Auto_InspectorPane = IsNullOrNothing(NewValue, False)
      ' The panel options are three independent booleans, and none of them changes another entry's
      ' flag here.
      Case "Use_MailAssignmentPanel" : objConnector.Settings.Use_MailAssignmentPanel = IsNullOrNothing(NewValue, False)
      Case "Auto_MailAssignmentPanel" : objConnector.Settings.Auto_MailAssignmentPanel = IsNullOrNothing(NewValue, False)

      '== tab settings, group WinTopMost
      Case "CRX_Extension" : objConnector.Settings.CRX_Extension = NewValue.ToString
      ' The IncludeOLMain entry's flag is set from the WinTopMost_Off value just stored, so after
      ' this case the two hold the same value.
      Case "WinTopMost_Off" : objConnector.Settings.WinTopMost_Off = IsNullOrNothing(NewValue, False)
        Dim bolTmp As Boolean = objConnector.Settings.WinTopMost_Off
        objPropertyGrid.Item("WinTopMost_IncludeOLMain") = bolTmp
      Case "WinTopMost_IncludeOLMain" : objConnector.Settings.WinTopMost_IncludeOLMain = IsNullOrNothing(NewValue, False)

      '== tab settings, group email handling
      Case "DumpInternalMails" : objConnector.Settings.DumpInternalMails = IsNullOrNothing(NewValue, False)

      ' DumpForward_AllFolders gets the inverse flag of DumpForwards: enabling DumpForwards sets
      ' that entry's flag to False, and disabling it sets True.
      Case "DumpForwards" : objConnector.Settings.DumpForwards = IsNullOrNothing(NewValue, False)
        objPropertyGrid.Item("DumpForward_AllFolders") = Not (objConnector.Settings.DumpForwards)

      Case "DumpForward_AllFolders" : objConnector.Settings.DumpForward_AllFolders = IsNullOrNothing(NewValue, False)

      Case "DumpMeetingItems" : objConnector.Settings.DumpMeetingItems = IsNullOrNothing(NewValue, False)
      Case "DumpTaskRequestItems" : objConnector.Settings.DumpTaskRequestItems = IsNullOrNothing(NewValue, False)

      '== tab settings, group appointments
      Case "SupportApptDragDrop" : objConnector.Settings.SupportApptDragDrop = IsNullOrNothing(NewValue, False)

      '== tab settings, group mail address
      Case "ContactInfoInBody" : objConnector.Settings.ContactInfoInBody = IsNullOrNothing(NewValue, False)

      '== tab settings, group taks mails
      Case "MailTasks_AskOnDump" : objConnector.Settings.MailTasks_AskOnDump = IsNullOrNothing(NewValue, False)


      '== tab views
      Case "cRM_CommView" : objConnector.Settings.cRM_CommView = NewValue.ToString
      ' The view names are stored as text without checks. The DistributionView case further down
      ' writes to cRM_DistributionView, so that grid ID and its setting name differ.
      Case "cRM_PersonView" : objConnector.Settings.cRM_PersonView = NewValue.ToString
      Case "cRM_CompanyView" : objConnector.Settings.cRM_CompanyView = NewValue.ToString
      Case "cRM_EmployeeView" : objConnector.Settings.cRM_EmployeeView = NewValue.ToString
      Case "DistributionView" : objConnector.Settings.cRM_DistributionView = NewValue.ToString

      '== tab typdir 
      Case "cRM_Modeltype_TypDir" : Dim strModel As String = NewValue.ToString
        ' Type_ID and DIR_ID get an Item flag of True only when the selected text is exactly
        ' "Comboboxen", compared case-sensitively. TypDirModel itself is stored as the integer
        ' that the same text converts to.
        Dim bolTmp As Boolean = (strModel = "Comboboxen")
        ' The stored TypDirModel value decides, in the Disp cases below, whether a display text
        ' copies the ID or looks up its name. Those cases read it when they run, so this case does
        ' not rewrite display texts already stored.
        objConnector.Settings.TypDirModel = CType(strModel, Integer)
        objPropertyGrid.Item("Type_ID") = bolTmp
        objPropertyGrid.Item("DIR_ID") = bolTmp

      ' Choosing a table stores its name and passes it with vlTypFields to Fill_FieldList to
      ' rebuild that value list. Each Table_ case below pairs its own table setting with its own
      ' value list in the same way.
      Case "Table_TYP" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_TYP = strModel
        Fill_FieldList(strModel, vlTypFields)

      ' Editing Type_ID only stores the field name and does not reload vlTypes; only a Type_Name
      ' edit calls FillValues.
      Case "Type_ID" : objConnector.Settings.Type_ID = NewValue.ToString
      Case "Type_Name" : objConnector.Settings.Type_Name = NewValue.ToString
        ' FillValues receives the key "Type" and the vlTypes list, which the three type Disp cases
        ' below search by ID when TypDirModel is not 1.
        FillValues("Type", vlTypes)

      ' The raw value is stored as the ID. The display text is the same value when TypDirModel is
      ' 1, and otherwise the name that GetValueListNameFromID finds for that ID in vlTypes.
      Case "TypeID_Mail_Disp" : objConnector.Settings.TypeID_Mail = NewValue.ToString
        If objConnector.Settings.TypDirModel = 1 Then
          objConnector.Settings.TypeID_Mail_Disp = NewValue.ToString
        Else
          objConnector.Settings.TypeID_Mail_Disp = GetValueListNameFromID(vlTypes, NewValue.ToString)
        End If
      ' Appointments follow the same ID-plus-display rule as mail, again looking names up in
      ' vlTypes.
      Case "TypeID_Appt_Disp" : objConnector.Settings.TypeID_Appt = NewValue.ToString
        If objConnector.Settings.TypDirModel = 1 Then
          objConnector.Settings.TypeID_Appt_Disp = NewValue.ToString
        Else
          objConnector.Settings.TypeID_Appt_Disp = GetValueListNameFromID(vlTypes, NewValue.ToString)
        End If

      ' Tasks use the same rule, so all three item kinds share the vlTypes list and the
      ' TypDirModel switch.
      Case "TypeID_Task_Disp" : objConnector.Settings.TypeID_Task = NewValue.ToString
        If objConnector.Settings.TypDirModel = 1 Then
          objConnector.Settings.TypeID_Task_Disp = NewValue.ToString
        Else
          objConnector.Settings.TypeID_Task_Disp = GetValueListNameFromID(vlTypes, NewValue.ToString)
        End If

      '== tab DIRECTION
      Case "Table_DIRECTION" : Dim strModel As String = NewValue.ToString
        ' The direction table refills vlDirFields through Fill_FieldList, mirroring the type table
        ' case.
        objConnector.Settings.Table_DIRECTION = strModel
        Fill_FieldList(strModel, vlDirFields)

      ' As with Type_ID, a DIR_ID edit stores the field name only, and only DIR_Name reloads the
      ' direction list.
      Case "DIR_ID" : objConnector.Settings.DIR_ID = NewValue.ToString
      ' FillValues reloads vlDirections under the key "Direction". That list is the one the
      ' inbound, outbound and internal Disp cases search.
      Case "DIR_Name" : objConnector.Settings.DIR_Name = NewValue.ToString
        FillValues("Direction", vlDirections)

      ' Each direction stores the raw ID and a display text. The text is copied when TypDirModel
      ' is 1 and is otherwise looked up by ID in vlDirections, using the model value stored at the
      ' time of this edit.
      Case "TypeID_DirInBound_Disp" : objConnector.Settings.TypeID_DirInBound = NewValue.ToString
        If objConnector.Settings.TypDirModel = 1 Then
          objConnector.Settings.TypeID_DirInBound_Disp = NewValue.ToString
        Else
          objConnector.Settings.TypeID_DirInBound_Disp = GetValueListNameFromID(vlDirections, NewValue.ToString)
        End If

      Case "TypeID_DirOutBound_Disp" : objConnector.Settings.TypeID_DirOutBound = NewValue.ToString
        If objConnector.Settings.TypDirModel = 1 Then
          objConnector.Settings.TypeID_DirOutBound_Disp = NewValue.ToString
        Else
          objConnector.Settings.TypeID_DirOutBound_Disp = GetValueListNameFromID(vlDirections, NewValue.ToString)
        End If

      Case "TypeID_DirInternal_Disp" : objConnector.Settings.TypeID_DirInternal = NewValue.ToString
        If objConnector.Settings.TypDirModel = 1 Then
          objConnector.Settings.TypeID_DirInternal_Disp = NewValue.ToString
        Else
          objConnector.Settings.TypeID_DirInternal_Disp = GetValueListNameFromID(vlDirections, NewValue.ToString)
        End If
      '== tab PRIO
      Case "Table_PRIO" : Dim strModel As String = NewValue.ToString

        ' The priority table refills vlPrioFields. The level fields below are stored as plain
        ' text, with no lookup against that list.
        objConnector.Settings.Table_PRIO = strModel
        Fill_FieldList(strModel, vlPrioFields)

      ' Prio_Name reloads vlPrios through FillValues with the key "Priority". The Low, Normal and
      ' High values that follow are stored as typed.
      Case "Prio_Name" : objConnector.Settings.Prio_Name = NewValue.ToString
        FillValues("Priority", vlPrios)
      Case "Prio_Low" : objConnector.Settings.Prio_Low = NewValue.ToString
      Case "Prio_Normal" : objConnector.Settings.Prio_Normal = NewValue.ToString
      Case "Prio_High" : objConnector.Settings.Prio_High = NewValue.ToString

      '== tab STATUS
      Case "Table_STATUS" : Dim strModel As String = NewValue.ToString
        ' The status table refills vlStateFields, the value list used for the status field
        ' entries.
        objConnector.Settings.Table_STATUS = strModel
        Fill_FieldList(strModel, vlStateFields)


      ' Status_Name reloads vlStates under the key "States". The five state mappings below are
      ' stored as text without checking them against that list.
      Case "Status_Name" : objConnector.Settings.Status_Name = NewValue.ToString
        FillValues("States", vlStates)
      Case "State_NotStarted" : objConnector.Settings.State_NotStarted = NewValue.ToString
      Case "State_InProgress" : objConnector.Settings.State_InProgress = NewValue.ToString
      Case "State_Complete" : objConnector.Settings.State_Complete = NewValue.ToString
      Case "State_Waiting" : objConnector.Settings.State_Waiting = NewValue.ToString
      Case "State_Deferred" : objConnector.Settings.State_Deferred = NewValue.ToString

      '== tab CATEGORIEs
      Case "CategoryModel" : Dim bolTmp As Boolean = (NewValue = 0)
        ' With NewValue equal to 0, bolTmp is True, so every category table and association entry
        ' gets the flag True. Any other value, for example 1, sets them all to False. The model
        ' itself is stored as Integer.
        objConnector.Settings.CategoryModel = CType(NewValue, Integer)
        ' The category table entry and its field entries share one flag, so switching the model
        ' flags the whole separate-table setup together.
        objPropertyGrid.Item("Table_Categories") = bolTmp

        objPropertyGrid.Item("CategorySID") = bolTmp
        objPropertyGrid.Item("CategoryName") = bolTmp

        objPropertyGrid.Item("Categorie_IsMail") = bolTmp
        objPropertyGrid.Item("Categorie_IsAppt") = bolTmp
        objPropertyGrid.Item("Categorie_IsTask") = bolTmp
        objPropertyGrid.Item("Categorie_IsAppt") = bolTmp
        objPropertyGrid.Item("Categorie_IsContact") = bolTmp

        objPropertyGrid.Item("Table_CategoryAss") = bolTmp

        objPropertyGrid.Item("CategoryAssSID") = bolTmp
        objPropertyGrid.Item("CategoryAssRECID_Cat") = bolTmp
        objPropertyGrid.Item("CategoryAssRECID_Comm") = bolTmp
        objPropertyGrid.Item("CategoryAssRECID_A") = bolTmp
        objPropertyGrid.Item("CategoryAssRECID_P") = bolTmp
        objPropertyGrid.Item("CategoryAssCreated") = bolTmp
        objPropertyGrid.Item("CategoryAssCreator") = bolTmp
        objPropertyGrid.Item("CategoryAssEdited") = bolTmp
        objPropertyGrid.Item("CategoryAssEditor") = bolTmp

        ' The Kategorie field entries of persons, companies and communications take the inverse
        ' flag. As a result, the separate category tables and the per-table Kategorie columns are
        ' never flagged True at the same time.
        objPropertyGrid.Item("PERS_Kategorie") = Not (bolTmp)
        objPropertyGrid.Item("FIRM_Kategorie") = Not (bolTmp)
        objPropertyGrid.Item("KOMM_Kategorie") = Not (bolTmp)


      Case "Table_Categories" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_Categories = strModel
        ' A new category table refills vlCatFields, while the association table on its own case
        ' fills vlCatAssFields, so the two lists are rebuilt independently.
        Fill_FieldList(strModel, vlCatFields)

      Case "CategorySID" : objConnector.Settings.CategorySID = NewValue.ToString
      Case "CategoryName" : objConnector.Settings.CategoryName = NewValue.ToString
      ' The Categorie_Is settings receive NewValue itself, with no ToString or IsNullOrNothing, so
      ' any conversion is left to the type of each setting.
      Case "Categorie_IsMail" : objConnector.Settings.Categorie_IsMail = NewValue
      Case "Categorie_IsAppt" : objConnector.Settings.Categorie_IsAppt = NewValue
      Case "Categorie_IsTask" : objConnector.Settings.Categorie_IsTask = NewValue
      Case "Categorie_IsContact" : objConnector.Settings.Categorie_IsContact = NewValue

      Case "Table_CategoryAss" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_CategoryAss = strModel
        ' Refilling vlCatAssFields here does not touch vlCatFields, even when both tables are set
        ' to the same name.
        Fill_FieldList(strModel, vlCatAssFields)

      Case "CategoryAssSID" : objConnector.Settings.CategoryAssSID = NewValue.ToString
      Case "CategoryAssRECID_Cat" : objConnector.Settings.CategoryAssRECID_Cat = NewValue.ToString
      Case "CategoryAssRECID_Comm" : objConnector.Settings.CategoryAssRECID_Comm = NewValue.ToString
      Case "CategoryAssRECID_A" : objConnector.Settings.CategoryAssRECID_A = NewValue.ToString
      Case "CategoryAssRECID_P" : objConnector.Settings.CategoryAssRECID_P = NewValue.ToString

        '== tab MailAddress
      Case "MailAddressModel" : Dim bolTmp As Boolean = (NewValue = 0)
        ' A MailAddressModel of 0 sets the flag True on the mail address table and its three field
        ' entries, and any other value sets False. The model is stored as Integer.
        objConnector.Settings.MailAddressModel = CType(NewValue, Integer)
        objPropertyGrid.Item("Table_MAILADDRESSES") = bolTmp
        objPropertyGrid.Item("MAILADDRESSES_SrcTable") = bolTmp
        objPropertyGrid.Item("MAILADDRESSES_SrcSID") = bolTmp
        objPropertyGrid.Item("MAILADDRESSES_Mail") = bolTmp

      Case "Table_MAILADDRESSES" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_MAILADDRESSES = strModel
        ' The mail address table refills vlMailAddrFields, the list used for its source table,
        ' source ID and mail columns.
        Fill_FieldList(strModel, vlMailAddrFields)

      Case "MAILADDRESSES_SrcTable" : objConnector.Settings.MAILADDRESSES_SrcTable = NewValue.ToString
      Case "MAILADDRESSES_SrcSID" : objConnector.Settings.MAILADDRESSES_SrcSID = NewValue.ToString
      Case "MAILADDRESSES_Mail" : objConnector.Settings.MAILADDRESSES_Mail = NewValue.ToString

        '== Tab Country
      Case "Table_LAND" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_LAND = strModel
        ' The country table refills vlCountryFields. The short and long name columns are stored as
        ' text on the next cases.
        Fill_FieldList(strModel, vlCountryFields)

      Case "LAND_kurz" : objConnector.Settings.LAND_kurz = NewValue.ToString
      Case "LAND_Lang" : objConnector.Settings.LAND_Lang = NewValue.ToString

        '== tab Employee
      Case "Table_EMP" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_EMP = strModel
        ' The employee table refills vlEmpFields. The employee columns below are each a plain text
        ' mapping.
        Fill_FieldList(strModel, vlEmpFields)

      Case "EMP_SID" : objConnector.Settings.EMP_SID = NewValue.ToString
      Case "EMP_UserName" : objConnector.Settings.EMP_UserName = NewValue.ToString
      Case "EMP_Mail" : objConnector.Settings.EMP_Mail = NewValue.ToString
      Case "EMP_Anrede" : objConnector.Settings.EMP_Anrede = NewValue.ToString
      Case "EMP_Titel" : objConnector.Settings.EMP_Titel = NewValue.ToString
      Case "EMP_Vorname" : objConnector.Settings.EMP_Vorname = NewValue.ToString
      Case "EMP_Name" : objConnector.Settings.EMP_Name = NewValue.ToString
      Case "EMP_Funktion" : objConnector.Settings.EMP_Funktion = NewValue.ToString
      Case "EMP_Grad" : objConnector.Settings.EMP_Grad = NewValue.ToString

        '== tab Personen
      Case "Table_PERSONEN" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_PERSONEN = strModel
        ' The person table refills vlPersFields. All the PERS_ column mappings after it are stored
        ' as text from ToString with no further effect.
        Fill_FieldList(strModel, vlPersFields)

      Case "PERS_SID" : objConnector.Settings.PERS_SID = NewValue.ToString
      Case "PERS_Kennung" : objConnector.Settings.PERS_Kennung = NewValue.ToString
      Case "PERS_Anrede" : objConnector.Settings.PERS_Anrede = NewValue.ToString
      Case "PERS_Titel" : objConnector.Settings.PERS_Titel = NewValue.ToString
      Case "PERS_Grade" : objConnector.Settings.PERS_Grade = NewValue.ToString
      Case "PERS_Vorname" : objConnector.Settings.PERS_Vorname = NewValue.ToString
      Case "PERS_Name" : objConnector.Settings.PERS_Name = NewValue.ToString
      Case "PERS_Namenszusatz" : objConnector.Settings.PERS_Namenszusatz = NewValue.ToString
      Case "PERS_Briefanrede" : objConnector.Settings.PERS_Briefanrede = NewValue.ToString
      Case "PERS_Grad" : objConnector.Settings.PERS_Grad = NewValue.ToString
      Case "PERS_Position" : objConnector.Settings.PERS_Position = NewValue.ToString
      Case "PERS_Abteilung" : objConnector.Settings.PERS_Abteilung = NewValue.ToString
      Case "PERS_Geburtstag" : objConnector.Settings.PERS_Geburtstag = NewValue.ToString
      Case "PERS_Jahrestag" : objConnector.Settings.PERS_Jahrestag = NewValue.ToString
      Case "PERS_Sprache" : objConnector.Settings.PERS_Sprache = NewValue.ToString
      Case "PERS_Foto" : objConnector.Settings.PERS_Foto = NewValue.ToString
      Case "PERS_Bemerkung" : objConnector.Settings.PERS_Bemerkung = NewValue.ToString
      ' PERS_Kategorie is one of the entries whose flag the CategoryModel case inverts. Its stored
      ' column name is kept whichever model is active.
      Case "PERS_Kategorie" : objConnector.Settings.PERS_Kategorie = NewValue.ToString


      Case "PERS_Mobil" : objConnector.Settings.PERS_Mobil = NewValue.ToString
      Case "PERS_AutoTelefon" : objConnector.Settings.PERS_AutoTelefon = NewValue.ToString
      Case "PERS_FunkTelefon" : objConnector.Settings.PERS_FunkTelefon = NewValue.ToString
      Case "PERS_Telefon" : objConnector.Settings.PERS_Telefon = NewValue.ToString
      Case "PERS_HauptTelefon" : objConnector.Settings.PERS_HauptTelefon = NewValue.ToString
      Case "PERS_Telefax" : objConnector.Settings.PERS_Telefax = NewValue.ToString
      Case "PERS_Mail" : objConnector.Settings.PERS_Mail = NewValue.ToString
      Case "PERS_PRIV_Strasse" : objConnector.Settings.PERS_PRIV_Strasse = NewValue.ToString
      Case "PERS_PRIV_Postfach" : objConnector.Settings.PERS_PRIV_Postfach = NewValue.ToString
      Case "PERS_PRIV_PLZ" : objConnector.Settings.PERS_PRIV_PLZ = NewValue.ToString
      Case "PERS_PRIV_Ort" : objConnector.Settings.PERS_PRIV_Ort = NewValue.ToString
      Case "PERS_PRIV_Bundesland" : objConnector.Settings.PERS_PRIV_Bundesland = NewValue.ToString
      Case "PERS_PRIV_Land" : objConnector.Settings.PERS_PRIV_Land = NewValue.ToString
      Case "PERS_PRIV_Telefon" : objConnector.Settings.PERS_PRIV_Telefon = NewValue.ToString
      Case "PERS_PRIV_Telefax" : objConnector.Settings.PERS_PRIV_Telefax = NewValue.ToString
      Case "PERS_PRIV_Web" : objConnector.Settings.PERS_PRIV_Web = NewValue.ToString


      Case "PERS_SONST_Strasse" : objConnector.Settings.PERS_SONST_Strasse = NewValue.ToString
      Case "PERS_SONST_Postfach" : objConnector.Settings.PERS_SONST_Postfach = NewValue.ToString
      Case "PERS_SONST_PLZ" : objConnector.Settings.PERS_SONST_PLZ = NewValue.ToString
      Case "PERS_SONST_Ort" : objConnector.Settings.PERS_SONST_Ort = NewValue.ToString
      Case "PERS_SONST_Bundesland" : objConnector.Settings.PERS_SONST_Bundesland = NewValue.ToString
      Case "PERS_SONST_Land" : objConnector.Settings.PERS_SONST_Land = NewValue.ToString

      Case "PERS_AssistentName" : objConnector.Settings.PERS_AssistentName = NewValue.ToString
      Case "PERS_AssistentTel" : objConnector.Settings.PERS_AssistentTel = NewValue.ToString
      Case "PERS_Userfield1" : objConnector.Settings.PERS_Userfield1 = NewValue.ToString
      Case "PERS_Userfield2" : objConnector.Settings.PERS_Userfield2 = NewValue.ToString
      Case "PERS_Userfield3" : objConnector.Settings.PERS_Userfield3 = NewValue.ToString
      Case "PERS_Userfield4" : objConnector.Settings.PERS_Userfield4 = NewValue.ToString

      Case "PERS_ErfDat" : objConnector.Settings.PERS_ErfDat = NewValue.ToString
      Case "PERS_ErfUser" : objConnector.Settings.PERS_ErfUser = NewValue.ToString
      Case "PERS_LastDat" : objConnector.Settings.PERS_LastDat = NewValue.ToString
      Case "PERS_LastUser" : objConnector.Settings.PERS_LastUser = NewValue.ToString
      Case "PERS_SID_Firma" : objConnector.Settings.PERS_SID_Firma = NewValue.ToString
      Case "PERS_REL_Emp" : objConnector.Settings.PERS_REL_Emp = NewValue.ToString
      ' The grid ID is spelled PERS_LASTKAT while the setting is PERS_LastCat. FIRM_ and KOMM_ use
      ' the same naming pair.
      Case "PERS_LASTKAT" : objConnector.Settings.PERS_LastCat = NewValue.ToString

        '== tab Firmen
      Case "Table_FIRMEN" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_FIRMEN = strModel
        ' The company table refills vlFirmFields for the FIRM_ column entries that follow.
        Fill_FieldList(strModel, vlFirmFields)

      Case "FIRM_SID" : objConnector.Settings.FIRM_SID = NewValue.ToString
      Case "FIRM_Kennung" : objConnector.Settings.FIRM_Kennung = NewValue.ToString

      Case "FIRM_Firma1" : objConnector.Settings.FIRM_Firma1 = NewValue.ToString
      Case "FIRM_Firma2" : objConnector.Settings.FIRM_Firma2 = NewValue.ToString
      Case "FIRM_Firma3" : objConnector.Settings.FIRM_Firma3 = NewValue.ToString
      Case "FIRM_Strasse" : objConnector.Settings.FIRM_Strasse = NewValue.ToString
      Case "FIRM_Postfach" : objConnector.Settings.FIRM_Postfach = NewValue.ToString
      Case "FIRM_PLZ" : objConnector.Settings.FIRM_PLZ = NewValue.ToString
      Case "FIRM_Ort" : objConnector.Settings.FIRM_Ort = NewValue.ToString
      Case "FIRM_Bundesland" : objConnector.Settings.FIRM_Bundesland = NewValue.ToString
      Case "FIRM_Land" : objConnector.Settings.FIRM_Land = NewValue.ToString

      Case "FIRM_Telefon1" : objConnector.Settings.FIRM_Telefon1 = NewValue.ToString
      Case "FIRM_Telefon2" : objConnector.Settings.FIRM_Telefon2 = NewValue.ToString
      Case "FIRM_Telefax1" : objConnector.Settings.FIRM_Telefax1 = NewValue.ToString
      Case "FIRM_Mail" : objConnector.Settings.FIRM_Mail = NewValue.ToString
      Case "FIRM_Web" : objConnector.Settings.FIRM_Web = NewValue.ToString
      Case "FIRM_Bemerkung" : objConnector.Settings.FIRM_Bemerkung = NewValue.ToString
      ' FIRM_Kategorie, like PERS_Kategorie, keeps its stored value when CategoryModel changes;
      ' only its grid flag moves.
      Case "FIRM_Kategorie" : objConnector.Settings.FIRM_Kategorie = NewValue.ToString
      Case "FIRM_Number" : objConnector.Settings.FIRM_Number = NewValue.ToString
      Case "FIRM_ErfDat" : objConnector.Settings.FIRM_ErfDat = NewValue.ToString
      Case "FIRM_ErfUser" : objConnector.Settings.FIRM_ErfUser = NewValue.ToString
      Case "FIRM_LastDat" : objConnector.Settings.FIRM_LastDat = NewValue.ToString
      Case "FIRM_LastUser" : objConnector.Settings.FIRM_LastUser = NewValue.ToString
      Case "FIRM_REL_Emp" : objConnector.Settings.FIRM_REL_Emp = NewValue.ToString
      Case "FIRM_LASTKAT" : objConnector.Settings.FIRM_LastCat = NewValue.ToString
        '== tab Kommunikation
      Case "Table_KOMMUNIKATION" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_KOMMUNIKATION = strModel
        ' The communication table refills vlKommFields for the KOMM_ column entries and the link
        ' ID entries that follow.
        Fill_FieldList(strModel, vlKommFields)

      Case "KOMM_SID" : objConnector.Settings.KOMM_SID = NewValue.ToString
      Case "KOMM_Beginn" : objConnector.Settings.KOMM_Beginn = NewValue.ToString
      Case "KOMM_BeginnStd" : objConnector.Settings.KOMM_BeginnStd = NewValue.ToString
      Case "KOMM_Ende" : objConnector.Settings.KOMM_Ende = NewValue.ToString
      Case "KOMM_EndeStd" : objConnector.Settings.KOMM_EndeStd = NewValue.ToString
      Case "KOMM_Betreff" : objConnector.Settings.KOMM_Betreff = NewValue.ToString
      Case "KOMM_Beginn2" : objConnector.Settings.KOMM_Beginn2 = NewValue.ToString
      Case "KOMM_Fertig" : objConnector.Settings.KOMM_Fertig = NewValue.ToString
      Case "KOMM_ErledigtVon" : objConnector.Settings.KOMM_ErledigtVon = NewValue.ToString
      Case "KOMM_Bemerkung" : objConnector.Settings.KOMM_Bemerkung = NewValue.ToString
      Case "KOMM_Kategorie" : objConnector.Settings.KOMM_Kategorie = NewValue.ToString
      Case "KOMM_Anhang" : objConnector.Settings.KOMM_Anhang = NewValue.ToString
      Case "KOMM_AnzahlAnhaenge" : objConnector.Settings.KOMM_AnzahlAnhaenge = NewValue.ToString
      Case "KOMM_Typ" : objConnector.Settings.KOMM_Typ = NewValue.ToString
      Case "KOMM_Dir" : objConnector.Settings.KOMM_Dir = NewValue.ToString
      Case "KOMM_Prio" : objConnector.Settings.KOMM_Prio = NewValue.ToString
      Case "KOMM_Status" : objConnector.Settings.KOMM_Status = NewValue.ToString
      Case "KOMM_Tn_Erf" : objConnector.Settings.KOMM_Tn_Erf = NewValue.ToString
      Case "KOMM_Tn_Opt" : objConnector.Settings.KOMM_Tn_Opt = NewValue.ToString
      Case "KOMM_Pfad" : objConnector.Settings.KOMM_Pfad = NewValue.ToString
      Case "KOMM_BLOB" : objConnector.Settings.KOMM_BLOB = NewValue.ToString
      Case "KOMM_Datei" : objConnector.Settings.KOMM_Datei = NewValue.ToString
      Case "KOMM_Ort" : objConnector.Settings.KOMM_Ort = NewValue.ToString
      Case "KOMM_SID_Firma" : objConnector.Settings.KOMM_SID_Firma = NewValue.ToString
      Case "KOMM_SID_Pers" : objConnector.Settings.KOMM_SID_Pers = NewValue.ToString
      Case "KOMM_REL_Emp" : objConnector.Settings.KOMM_REL_Emp = NewValue.ToString
      Case "KOMM_REL_Deleg" : objConnector.Settings.KOMM_REL_Deleg = NewValue.ToString
      Case "KOMM_RECID_KOMM" : objConnector.Settings.KOMM_RECID_KOMM = NewValue.ToString
        ' The MailTasks_AskOnDump entry gets the flag True only when the new field name is empty
        ' after trimming. A value of spaces counts as empty, and any column name sets the flag to
        ' False.
        objPropertyGrid.Item("MailTasks_AskOnDump") = (NewValue.ToString.Trim.Length = 0)
      Case "KOMM_ErfDat" : objConnector.Settings.KOMM_ErfDat = NewValue.ToString
      Case "KOMM_ErfUser" : objConnector.Settings.KOMM_ErfUser = NewValue.ToString
      Case "KOMM_LastDat" : objConnector.Settings.KOMM_LastDat = NewValue.ToString
      Case "KOMM_LastUser" : objConnector.Settings.KOMM_LastUser = NewValue.ToString
      Case "KOMM_LASTKAT" : objConnector.Settings.KOMM_LastCat = NewValue.ToString
        '== tab Verteiler
      Case "Table_VERTEILER" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_VERTEILER = strModel
        Fill_FieldList(strModel, vlVertFields)
        ' The DistributionView entry's flag becomes True when the distribution table name is
        ' empty; naming a table sets it to False.
        objPropertyGrid.Item("DistributionView") = (strModel.Length = 0)


      Case "VERT_SID" : objConnector.Settings.VERT_SID = NewValue.ToString
      Case "VERT_Name" : objConnector.Settings.VERT_Name = NewValue.ToString
      Case "VERT_ErfDat" : objConnector.Settings.VERT_ErfDat = NewValue.ToString
      Case "VERT_ErfUser" : objConnector.Settings.VERT_ErfUser = NewValue.ToString
      Case "VERT_LastDat" : objConnector.Settings.VERT_LastDat = NewValue.ToString
      Case "VERT_LastUser" : objConnector.Settings.VERT_LastUser = NewValue.ToString

        '== tab zVerteiler
      Case "Table_zVERTEILER" : Dim strModel As String = NewValue.ToString
        objConnector.Settings.Table_zVERTEILER = strModel
        ' The distribution assignment table refills vlVertAssFields. It sets no flags, unlike the
        ' distribution table case.
        Fill_FieldList(strModel, vlVertAssFields)

      Case "zVERT_SID" : objConnector.Settings.zVERT_SID = NewValue.ToString
      Case "zVERT_RECID_Vert" : objConnector.Settings.zVERT_RECID_Vert = NewValue.ToString
      Case "zVERT_SID_Firma" : objConnector.Settings.zVERT_SID_Firma = NewValue.ToString
      Case "zVERT_SID_Pers" : objConnector.Settings.zVERT_SID_Pers = NewValue.ToString
      Case "zVERT_ErfDat" : objConnector.Settings.zVERT_ErfDat = NewValue.ToString
      Case "zVERT_ErfUser" : objConnector.Settings.zVERT_ErfUser = NewValue.ToString
      Case "zVERT_LastDat" : objConnector.Settings.zVERT_LastDat = NewValue.ToString
      Case "zVERT_LastUser" : objConnector.Settings.zVERT_LastUser = NewValue.ToString

        '== tab Link Model + Links
      Case "KOMM_SID_Link1" : Dim strNEW As String = (NewValue.ToString)
        ' For link slot 1, bolTmp is True when the new ID text is empty. The check uses length 0
        ' with no trimming, so spaces count as set, unlike the trimmed check used for
        ' KOMM_RECID_KOMM.
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        ' KOMM_SID_Link is written at the slot's index, 1 to 10 in these cases. Each per-slot link
        ' entry below, including the view, then takes bolTmp, so clearing the ID flips the whole
        ' group at once.
        objConnector.Settings.KOMM_SID_Link(1) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural1") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular1") = bolTmp

        objPropertyGrid.Item("LINK_Pattern1") = bolTmp
        objPropertyGrid.Item("LINK_Model1") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table1") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID1") = bolTmp
        objPropertyGrid.Item("LINK_Identifier1") = bolTmp
        objPropertyGrid.Item("LINK_Info1_1") = bolTmp
        objPropertyGrid.Item("LINK_Info2_1") = bolTmp
        objPropertyGrid.Item("LINK_Info3_1") = bolTmp
        objPropertyGrid.Item("LINK_Complete1") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID1") = bolTmp
        objPropertyGrid.Item("LINK_PERSID1") = bolTmp

        ' The view entry shares bolTmp. The sub-view and sub-table entries use bolSub from the
        ' next line instead.
        objPropertyGrid.Item("cRM_LinkView1") = bolTmp
        ' IIf evaluates both branches, so LINK_Model(1) is read even when the ID is empty. bolSub
        ' is True when the ID is empty or the slot's model is 0; a non-empty ID with model 2 gives
        ' False. The LINK_Model handler in Case Else uses the same formula, so the sub entries
        ' stay in step whichever of the two is edited.
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(1) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView1") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table1") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID1") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID1") = bolSub

      ' Slots 2 to 10 repeat the slot 1 case, with the index changed in KOMM_SID_Link, in
      ' LINK_Model and in every grid entry name. The number in each name must match the index, or
      ' another slot's flags would change.
      Case "KOMM_SID_Link2" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(2) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural2") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular2") = bolTmp

        objPropertyGrid.Item("LINK_Pattern2") = bolTmp
        objPropertyGrid.Item("LINK_Model2") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table2") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID2") = bolTmp
        objPropertyGrid.Item("LINK_Identifier2") = bolTmp
        objPropertyGrid.Item("LINK_Info1_2") = bolTmp
        objPropertyGrid.Item("LINK_Info2_2") = bolTmp
        objPropertyGrid.Item("LINK_Info3_2") = bolTmp
        objPropertyGrid.Item("LINK_Complete2") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID2") = bolTmp
        objPropertyGrid.Item("LINK_PERSID2") = bolTmp

        objPropertyGrid.Item("cRM_LinkView2") = bolTmp
        ' bolSub for slot 2 reads LINK_Model(2) as stored before this event, because this case
        ' does not change the model.
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(2) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView2") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table2") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID2") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID2") = bolSub

      Case "KOMM_SID_Link3" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(3) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural3") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular3") = bolTmp

        objPropertyGrid.Item("LINK_Pattern3") = bolTmp
        objPropertyGrid.Item("LINK_Model3") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table3") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID3") = bolTmp
        objPropertyGrid.Item("LINK_Identifier3") = bolTmp
        objPropertyGrid.Item("LINK_Info1_3") = bolTmp
        objPropertyGrid.Item("LINK_Info2_3") = bolTmp
        objPropertyGrid.Item("LINK_Info3_3") = bolTmp
        objPropertyGrid.Item("LINK_Complete3") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID3") = bolTmp
        objPropertyGrid.Item("LINK_PERSID3") = bolTmp

        objPropertyGrid.Item("cRM_LinkView3") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(3) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView3") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table3") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID3") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID3") = bolSub

      Case "KOMM_SID_Link4" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(4) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural4") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular4") = bolTmp

        objPropertyGrid.Item("LINK_Pattern4") = bolTmp
        objPropertyGrid.Item("LINK_Model4") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table4") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID4") = bolTmp
        objPropertyGrid.Item("LINK_Identifier4") = bolTmp
        objPropertyGrid.Item("LINK_Info1_4") = bolTmp
        objPropertyGrid.Item("LINK_Info2_4") = bolTmp
        objPropertyGrid.Item("LINK_Info3_4") = bolTmp
        objPropertyGrid.Item("LINK_Complete4") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID4") = bolTmp
        objPropertyGrid.Item("LINK_PERSID4") = bolTmp

        objPropertyGrid.Item("cRM_LinkView4") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(4) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView4") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table4") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID4") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID4") = bolSub

      Case "KOMM_SID_Link5" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(5) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural5") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular5") = bolTmp

        objPropertyGrid.Item("LINK_Pattern5") = bolTmp
        objPropertyGrid.Item("LINK_Model5") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table5") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID5") = bolTmp
        objPropertyGrid.Item("LINK_Identifier5") = bolTmp
        objPropertyGrid.Item("LINK_Info1_5") = bolTmp
        objPropertyGrid.Item("LINK_Info2_5") = bolTmp
        objPropertyGrid.Item("LINK_Info3_5") = bolTmp
        objPropertyGrid.Item("LINK_Complete5") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID5") = bolTmp
        objPropertyGrid.Item("LINK_PERSID5") = bolTmp

        objPropertyGrid.Item("cRM_LinkView5") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(5) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView5") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table5") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID5") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID5") = bolSub

      Case "KOMM_SID_Link6" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(6) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural6") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular6") = bolTmp

        objPropertyGrid.Item("LINK_Pattern6") = bolTmp
        objPropertyGrid.Item("LINK_Model6") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table6") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID6") = bolTmp
        objPropertyGrid.Item("LINK_Identifier6") = bolTmp
        objPropertyGrid.Item("LINK_Info1_6") = bolTmp
        objPropertyGrid.Item("LINK_Info2_6") = bolTmp
        objPropertyGrid.Item("LINK_Info3_6") = bolTmp
        objPropertyGrid.Item("LINK_Complete6") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID6") = bolTmp
        objPropertyGrid.Item("LINK_PERSID6") = bolTmp

        objPropertyGrid.Item("cRM_LinkView6") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(6) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView6") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table6") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID6") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID6") = bolSub

      Case "KOMM_SID_Link7" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(7) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural7") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular7") = bolTmp

        objPropertyGrid.Item("LINK_Pattern7") = bolTmp
        objPropertyGrid.Item("LINK_Model7") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table7") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID7") = bolTmp
        objPropertyGrid.Item("LINK_Identifier7") = bolTmp
        objPropertyGrid.Item("LINK_Info1_7") = bolTmp
        objPropertyGrid.Item("LINK_Info2_7") = bolTmp
        objPropertyGrid.Item("LINK_Info3_7") = bolTmp
        objPropertyGrid.Item("LINK_Complete7") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID7") = bolTmp
        objPropertyGrid.Item("LINK_PERSID7") = bolTmp

        objPropertyGrid.Item("cRM_LinkView7") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(7) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView7") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table7") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID7") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID7") = bolSub

      Case "KOMM_SID_Link8" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(8) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural8") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular8") = bolTmp

        objPropertyGrid.Item("LINK_Pattern8") = bolTmp
        objPropertyGrid.Item("LINK_Model8") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table8") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID8") = bolTmp
        objPropertyGrid.Item("LINK_Identifier8") = bolTmp
        objPropertyGrid.Item("LINK_Info1_8") = bolTmp
        objPropertyGrid.Item("LINK_Info2_8") = bolTmp
        objPropertyGrid.Item("LINK_Info3_8") = bolTmp
        objPropertyGrid.Item("LINK_Complete8") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID8") = bolTmp
        objPropertyGrid.Item("LINK_PERSID8") = bolTmp

        objPropertyGrid.Item("cRM_LinkView8") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(8) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView8") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table8") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID8") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID8") = bolSub

      Case "KOMM_SID_Link9" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(9) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural9") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular9") = bolTmp

        objPropertyGrid.Item("LINK_Pattern9") = bolTmp
        objPropertyGrid.Item("LINK_Model9") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table9") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID9") = bolTmp
        objPropertyGrid.Item("LINK_Identifier9") = bolTmp
        objPropertyGrid.Item("LINK_Info1_9") = bolTmp
        objPropertyGrid.Item("LINK_Info2_9") = bolTmp
        objPropertyGrid.Item("LINK_Info3_9") = bolTmp
        objPropertyGrid.Item("LINK_Complete9") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID9") = bolTmp
        objPropertyGrid.Item("LINK_PERSID9") = bolTmp

        objPropertyGrid.Item("cRM_LinkView9") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(9) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView9") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table9") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID9") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID9") = bolSub

      Case "KOMM_SID_Link10" : Dim strNEW As String = (NewValue.ToString)
        Dim bolTmp As Boolean = (strNEW.Length = 0)
        objConnector.Settings.KOMM_SID_Link(10) = strNEW
        objPropertyGrid.Item("LINK_Name_Plural10") = bolTmp
        objPropertyGrid.Item("LINK_Name_Singular10") = bolTmp

        objPropertyGrid.Item("LINK_Pattern10") = bolTmp
        objPropertyGrid.Item("LINK_Model10") = bolTmp
        objPropertyGrid.Item("LINK_Main_Table10") = bolTmp
        objPropertyGrid.Item("LINK_Main_ID10") = bolTmp
        objPropertyGrid.Item("LINK_Identifier10") = bolTmp
        objPropertyGrid.Item("LINK_Info1_10") = bolTmp
        objPropertyGrid.Item("LINK_Info2_10") = bolTmp
        objPropertyGrid.Item("LINK_Info3_10") = bolTmp
        objPropertyGrid.Item("LINK_Complete10") = bolTmp
        objPropertyGrid.Item("LINK_FIRMID10") = bolTmp
        objPropertyGrid.Item("LINK_PERSID10") = bolTmp

        objPropertyGrid.Item("cRM_LinkView10") = bolTmp
        Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(10) = 0)))
        objPropertyGrid.Item("cRM_LinkSubView10") = bolSub
        objPropertyGrid.Item("LINK_Sub_Table10") = bolSub
        objPropertyGrid.Item("LINK_Sub_ID10") = bolSub
        objPropertyGrid.Item("LINK_Sub_MAINID10") = bolSub

      ' IDs without an explicit case arrive here and are matched by prefix. Val parses the slot
      ' number after the prefix, and a result of 0, from a missing or non-numeric suffix, skips
      ' the write. Each Substring offset equals its prefix length, so
      ' "cRM_LinkView3".Substring(12) is "3".
      Case Else
        Dim intVal As Integer = 0

        If ID.StartsWith("cRM_LinkView") Then
          ' Val stops at the first non-numeric character and returns a Double, which becomes
          ' Integer on assignment; "cRM_LinkView10" yields 10.
          intVal = Val(ID.Substring(12))
          If intVal > 0 Then objConnector.Settings.cRM_LinkView(intVal) = NewValue.ToString
        End If
        If ID.StartsWith("cRM_LinkSubView") Then
          intVal = Val(ID.Substring(15))
          If intVal > 0 Then objConnector.Settings.cRM_LinkSubView(intVal) = NewValue.ToString
        End If
        If ID.StartsWith("LINK_Name_Plural") Then
          intVal = Val(ID.Substring(16))
          If intVal > 0 Then objConnector.Settings.LINK_Name_Plural(intVal) = NewValue.ToString
        End If
        ' The blocks are separate Ifs rather than ElseIf, but no prefix here is the start of
        ' another, so at most one block acts on a given ID.
        If ID.StartsWith("LINK_Name_Singular") Then
          intVal = Val(ID.Substring(18))
          If intVal > 0 Then objConnector.Settings.LINK_Name_Singular(intVal) = NewValue.ToString
        End If

        If ID.StartsWith("LINK_Pattern") Then
          intVal = Val(ID.Substring(12))
          If intVal > 0 Then objConnector.Settings.LINK_Pattern(intVal) = NewValue.ToString
        End If

        ' A model edit stores the text as Integer through CInt and then picks a table to rebuild
        ' the slot's ID field list. The choice compares the lowered text with two localized
        ' strings.
        If ID.StartsWith("LINK_Model") Then
          intVal = Val(ID.Substring(10))
          If intVal > 0 Then
            Dim strNEW As String = NewValue.ToString
            objConnector.Settings.LINK_Model(intVal) = CInt(strNEW)

            ' If neither localized string matches, strTable stays empty, the length check below
            ' skips Fill_FieldList, and vlLinkIDFields keeps its current content.
            Dim strTable As String = String.Empty
            Select Case strNEW.ToLower
              Case GetCultureString("000057") : strTable = objConnector.Settings.LINK_Main_Table(intVal)
              Case GetCultureString("000091") : strTable = objConnector.Settings.LINK_Sub_Table(intVal)
            End Select

            If strTable.Length > 0 Then Fill_FieldList(strTable, vlLinkIDFields(intVal))

            ' FIRMID and PERSID are re-flagged from the slot's stored KOMM_SID_Link text. The
            ' sub-table group uses the newly stored model, so with an ID set, changing the model
            ' to 0 flags the sub entries True and changing it to 1 flags them False.
            Dim strIndex As String = intVal.ToString
            Dim bolTmp As Boolean = (objConnector.Settings.KOMM_SID_Link(intVal).Length = 0)

            objPropertyGrid.Item("LINK_FIRMID" & strIndex) = bolTmp
            objPropertyGrid.Item("LINK_PERSID" & strIndex) = bolTmp

            Dim bolSub As Boolean = CBool(IIf(bolTmp, True, (objConnector.Settings.LINK_Model(intVal) = 0)))
            objPropertyGrid.Item("cRM_LinkSubView" & strIndex) = bolSub
            objPropertyGrid.Item("LINK_Sub_Table" & strIndex) = bolSub
            objPropertyGrid.Item("LINK_Sub_ID" & strIndex) = bolSub
            objPropertyGrid.Item("LINK_Sub_MAINID" & strIndex) = bolSub
          End If
        End If

        ' A new main table refills the slot's main field list. When the slot's model is 0, the ID
        ' field list is also filled from this table; otherwise it is left for the sub table to
        ' supply.
        If ID.StartsWith("LINK_Main_Table") Then
          intVal = Val(ID.Substring(15))
          If intVal > 0 Then
            Dim strTable As String = NewValue.ToString
            objConnector.Settings.LINK_Main_Table(intVal) = strTable
            Fill_FieldList(strTable, vlLinkMainFields(intVal))

            If objConnector.Settings.LINK_Model(intVal) = 0 Then
              Fill_FieldList(strTable, vlLinkIDFields(intVal))
            End If

          End If
        End If

        ' Main ID and identifier share the slot number parsing but only store text; they do not
        ' refill any list.
        If ID.StartsWith("LINK_Main_ID") Then
          intVal = Val(ID.Substring(12))
          If intVal > 0 Then objConnector.Settings.LINK_Main_ID(intVal) = NewValue.ToString
        End If
        If ID.StartsWith("LINK_Identifier") Then
          intVal = Val(ID.Substring(15))
          If intVal > 0 Then objConnector.Settings.LINK_Identifier(intVal) = NewValue.ToString
        End If

        ' The three info prefixes end in an underscore, so "LINK_Info2_7" gives slot 7 from
        ' Substring(11), and the digit in the prefix is never read as the slot.
        If ID.StartsWith("LINK_Info1_") Then
          intVal = Val(ID.Substring(11))
          If intVal > 0 Then objConnector.Settings.LINK_Info1(intVal) = NewValue.ToString
        End If
        If ID.StartsWith("LINK_Info2_") Then
          intVal = Val(ID.Substring(11))
          If intVal > 0 Then objConnector.Settings.LINK_Info2(intVal) = NewValue.ToString
        End If
        If ID.StartsWith("LINK_Info3_") Then
          intVal = Val(ID.Substring(11))
          If intVal > 0 Then objConnector.Settings.LINK_Info3(intVal) = NewValue.ToString
        End If

        If ID.StartsWith("LINK_Complete") Then
          intVal = Val(ID.Substring(13))
          If intVal > 0 Then objConnector.Settings.LINK_Complete(intVal) = NewValue.ToString
        End If

        ' FIRMID and PERSID use the same offset of 11 because both prefixes are 11 characters
        ' long.
        If ID.StartsWith("LINK_FIRMID") Then
          intVal = Val(ID.Substring(11))
          If intVal > 0 Then objConnector.Settings.LINK_FIRMID(intVal) = NewValue.ToString
        End If

        If ID.StartsWith("LINK_PERSID") Then
          intVal = Val(ID.Substring(11))
          If intVal > 0 Then objConnector.Settings.LINK_PERSID(intVal) = NewValue.ToString
        End If

        ' A new sub table refills both the slot's sub field list and its ID field list without
        ' checking the model. After a sub-table edit, the ID list therefore comes from the sub
        ' table whatever LINK_Model holds.
        If ID.StartsWith("LINK_Sub_Table") Then
          intVal = Val(ID.Substring(14))
          If intVal > 0 Then
            Dim strTable As String = NewValue.ToString
            objConnector.Settings.LINK_Sub_Table(intVal) = strTable

            Fill_FieldList(strTable, vlLinkSubFields(intVal))
            Fill_FieldList(strTable, vlLinkIDFields(intVal))

          End If
        End If
        If ID.StartsWith("LINK_Sub_ID") Then
          intVal = Val(ID.Substring(11))
          If intVal > 0 Then objConnector.Settings.LINK_Sub_ID(intVal) = NewValue.ToString
        End If
        ' LINK_Sub_MAINID and LINK_Sub_ID differ right after "LINK_Sub_", so neither block picks
        ' up the other's IDs.
        If ID.StartsWith("LINK_Sub_MAINID") Then
          intVal = Val(ID.Substring(15))
          If intVal > 0 Then objConnector.Settings.LINK_Sub_MAINID(intVal) = NewValue.ToString
        End If
    End Select

    ' Turns off the Resume Next handler before the method ends.
    On Error GoTo 0
  End Sub
End Class
