Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs a full automatic detection of the data model on the button click. It resets the
    ''' settings model, empties every value list, loads the cRM views, and then maps one group of
    ''' tables after another: types and directions, activities, categories, mail addresses,
    ''' countries, employees, persons, companies, distribution lists and activity links. The
    ''' activity block has to run before the link block, because links are only detected once
    ''' Table_KOMMUNIKATION is set, and they search vlKommFields for their key columns. It ends by
    ''' reloading the general options so the form shows the new mapping.
    ''' </summary>
    Private Sub btnAutoModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoModel.Click
        ' Detection reads the live schema. Both a configuration and a working connection are
        ' required before anything is reset.
        If objDb_Config IsNot Nothing Then
            ' Connect is called on the connection taken from objDb_Config. A False result skips
            ' the whole detection and falls through to the error message in the Else branch
            ' further down.
            If objDb_Config.Get_Connection.Connect Then

                ' Nothing is reset until the user confirms. Answering No leaves the current
                ' mapping as it is.
                If MyMsgBox(GetCultureString("000495") & vbLf & vbLf & GetCultureString("000496"), vbQuestion + vbYesNo + vbSystemModal, GetCultureString("000497")) = DialogResult.Yes Then
                    ' The wait cursor stays on through detection and through Load_GeneralOptions.
                    ' It is set back to default only after the options have been reloaded.
                    Me.Cursor = Cursors.WaitCursor
                    ' Every assignment with a leading dot inside this block writes to
                    ' objConnector.Settings. The block closes before Load_GeneralOptions, so the
                    ' options are reloaded from settings that are already complete.
                    With objConnector.Settings

                        ' 1. reset model
                        .Reset_DataModel()
                        ' The object states of all six groups go back to 0 together with the
                        ' model, before any table is detected again.
                        .Db_ObjectState("TrAbo") = 0
                        .Db_ObjectState("TrPers") = 0
                        .Db_ObjectState("TrComp") = 0
                        .Db_ObjectState("TrComm") = 0
                        .Db_ObjectState("TrDist") = 0
                        .Db_ObjectState("TrCat") = 0

                        ' 2. clear field lists
                        vlTypFields.ValueListItems.Clear()
                        ' Fill_FieldList and FillValues fill these lists further down, and
                        ' GetFieldName searches them. Emptying them first means a list whose table
                        ' is not found stays empty instead of offering columns from an earlier
                        ' run.
                        vlTypes.ValueListItems.Clear()
                        vlDirFields.ValueListItems.Clear()
                        vlDirections.ValueListItems.Clear()
                        vlKommFields.ValueListItems.Clear()
                        vlPrioFields.ValueListItems.Clear()
                        vlStateFields.ValueListItems.Clear()
                        vlPrios.ValueListItems.Clear()
                        vlStates.ValueListItems.Clear()
                        vlTypes.ValueListItems.Clear()
                        vlCatFields.ValueListItems.Clear()
                        vlCatAssFields.ValueListItems.Clear()
                        vlMailAddrFields.ValueListItems.Clear()
                        vlEmpFields.ValueListItems.Clear()
                        vlCountryFields.ValueListItems.Clear()
                        vlPersFields.ValueListItems.Clear()
                        vlFirmFields.ValueListItems.Clear()
                        vlMeetingFields.ValueListItems.Clear()
                        vlVertFields.ValueListItems.Clear()
                        vlVertAssFields.ValueListItems.Clear()

                        ' Link slots 1 to 10 are cleared, so slots not filled below hold no fields
                        ' from an earlier run.
                        For i As Integer = 1 To 10
                            ' The three link lists are indexed by slot number. The link section
                            ' below picks its slot with intI, so these arrays must hold at least
                            ' indexes 1 to 10.
                            vlLinkMainFields(i).ValueListItems.Clear()
                            vlLinkSubFields(i).ValueListItems.Clear()
                            vlLinkIDFields(i).ValueListItems.Clear()
                        Next

                        ' 2. get cRM views by schema
                        Select Case cmbWorkMode.SelectedIndex
                            ' Work mode index 2 takes views and connection from the local cRM
                            ' setup. Every other index uses the network setup.
                            Case 2
                                ' The same key goes to both calls on this branch. That way the
                                ' views and the model connection always come from the same cRM
                                ' setup.
                                GetcRMProjectViews("Local")
                                SetModelConnection("Local")
                            Case Else
                                ' Any index other than 2, including -1 when nothing is selected,
                                ' lands here and uses the network setup.
                                GetcRMProjectViews("Net")
                                SetModelConnection("Net")
                        End Select
                        ' These run after GetcRMProjectViews has loaded the project views for the
                        ' chosen setup. HasDistributionView is tested later in the distribution
                        ' list block.
                        SetcRMView("CommView")
                        SetcRMView("PersonView")
                        SetcRMView("CompanyView")
                        SetcRMView("EmployeeView")
                        SetcRMView("DistributionView")

                        ' 3. get NEW cRM Model of TYP and RICHTUNGEN if exists
                        SetTypeDir_Model()

                        ' Each block assigns strTable before use and clears it afterwards. An
                        ' empty value means the table was not found.
                        Dim strTable As String = String.Empty

                        ' TypDirModel is read right after SetTypeDir_Model and decides where types
                        ' and directions live. With 0 they come from separate lookup tables and
                        ' are resolved here. With 1 they are plain values in columns of the
                        ' activity table and are resolved further down, once that table is known.
                        ' With 1 and no activity table found, types and directions stay unmapped.
                        If .TypDirModel = 0 Then
                            ' standard keys
                            strTable = GetTableName("TYP,zTYP,ActivityTypes,ContactTypes")

                            ' TYP
                            If Not strTable.Trim.Length = 0 Then
                                ' Fill_FieldList loads the columns of the found table into
                                ' vlTypFields. The GetFieldName calls that follow search only that
                                ' list, so the fill must come first.
                                Fill_FieldList(strTable, vlTypFields)

                                ' Table_TYP is set only when a type table was found. Otherwise it
                                ' keeps the value left by Reset_DataModel.
                                .Table_TYP = strTable
                                ' Candidates are passed as one comma-separated string. An empty
                                ' result means none of them is a column of the table, and the
                                ' setting then stays empty.
                                .Type_ID = GetFieldName(vlTypFields, "SID_TYP,SID_zTYP,ID")
                                .Type_Name = GetFieldName(vlTypFields, "BEZEICHNUNG,Description_DE,Description")
                                ' FillValues runs only after the table and both column names have
                                ' been assigned. Directions, priorities and states later follow
                                ' the same order.
                                FillValues("Type", vlTypes)
                                ' The matched display text is kept in the _Disp setting. The next
                                ' line turns it into the ID that goes with it.
                                .TypeID_Mail_Disp = GetValuedName(vlTypes, "Mail,EMail,E-Mail,eMail")
                                ' In model 0 the ID is looked up from the display name matched on
                                ' the line before. Each _Disp line must stay ahead of its ID line.
                                .TypeID_Mail = GetValuedID(vlTypes, .TypeID_Mail_Disp)
                                ' The appointment and task pairs repeat the mail pattern. Each
                                ' pair draws on the vlTypes values filled a few lines above.
                                .TypeID_Appt_Disp = GetValuedName(vlTypes, "Termin,Appointment")
                                .TypeID_Appt = GetValuedID(vlTypes, .TypeID_Appt_Disp)
                                .TypeID_Task_Disp = GetValuedName(vlTypes, "Aufgabe,ToDo,Todo,Task")
                                .TypeID_Task = GetValuedID(vlTypes, .TypeID_Task_Disp)
                                ' strTable is cleared so the direction lookup that follows starts
                                ' with no table name.
                                strTable = ""
                            End If

                            ' RICHTUNG
                            strTable = GetTableName("RICHTUNGEN,DirectionTypes")
                            ' An empty name from GetTableName means no candidate table exists. The
                            ' whole block is then skipped and its settings stay as the reset left
                            ' them.
                            If Not strTable.Trim.Length = 0 Then

                                ' Direction columns get a list of their own, vlDirFields. That
                                ' keeps them from mixing with the type columns loaded above.
                                Fill_FieldList(strTable, vlDirFields)

                                ' Table_DIRECTION, DIR_ID and DIR_Name are all in place before
                                ' FillValues("Direction") reads values into vlDirections.
                                .Table_DIRECTION = strTable
                                .DIR_ID = GetFieldName(vlDirFields, "SID_RICHTUNGEN,ID")
                                .DIR_Name = GetFieldName(vlDirFields, "BEZEICHNUNG,Description_DE,Description")
                                FillValues("Direction", vlDirections)
                                ' Each direction display name is looked up first, then its ID is
                                ' resolved from that name, the same two-step order used for types.
                                .TypeID_DirInBound_Disp = GetValuedName(vlDirections, "eingehend,Eingehend,Inbound")
                                .TypeID_DirInBound = GetValuedID(vlDirections, .TypeID_DirInBound_Disp)
                                .TypeID_DirOutBound_Disp = GetValuedName(vlDirections, "ausgehend,Ausgehend,Outbound")
                                .TypeID_DirOutBound = GetValuedID(vlDirections, .TypeID_DirOutBound_Disp)
                                ' The internal direction takes the most candidates: German and
                                ' English forms, each with and without a leading capital.
                                .TypeID_DirInternal_Disp = GetValuedName(vlDirections, "intern,Intern,im Hause,Im Hause,persönlich,Persönlich,personal,Personal")
                                .TypeID_DirInternal = GetValuedID(vlDirections, .TypeID_DirInternal_Disp)
                                ' strTable is cleared before the activity table lookup reuses it.
                                strTable = ""

                            End If
                        End If

                        ' KOMMUNIKATION/AKTIVITAETEN / Kontakte
                        strTable = GetTableName("KOMMUNIKATION,KOMMUNIKATIONEN,AKTIVITAETEN,Activities,Contacts")
                        ' The priority, status and link sections, and the model 1 types and
                        ' directions, all depend on this table being found.
                        If Not strTable.Trim.Length = 0 Then
                            ' fill field lists
                            Fill_FieldList(strTable, vlKommFields)
                            ' The activity table is loaded three times because priority and status
                            ' are read from columns of that same table. Table_PRIO and
                            ' Table_STATUS are set to it further down.
                            Fill_FieldList(strTable, vlPrioFields)
                            ' vlStateFields holds the same columns as vlKommFields. It is filled
                            ' separately because it is a list of its own.
                            Fill_FieldList(strTable, vlStateFields)

                            ' assign model names
                            .Table_KOMMUNIKATION = strTable
                            ' Every KOMM_ setting below is found in vlKommFields. Each is empty
                            ' when none of its candidates exists, and later code here treats empty
                            ' as not mapped.
                            .KOMM_SID = GetFieldName(vlKommFields, "SID_KOMMUNIKATIONEN,SID_KOMMUNIKATION,SID_AKTIVITAETEN,SID_AKTIVITAET,ID")
                            .KOMM_Beginn = GetFieldName(vlKommFields, "BEGINN,DateTime")
                            ' BEGINN_STD is the only candidate. Schemas without that column leave
                            ' KOMM_BeginnStd empty, and the same goes for ENDE_STD on the next
                            ' lines.
                            .KOMM_BeginnStd = GetFieldName(vlKommFields, "BEGINN_STD")
                            .KOMM_Ende = GetFieldName(vlKommFields, "ENDE,DateTime_End")
                            .KOMM_EndeStd = GetFieldName(vlKommFields, "ENDE_STD")
                            ' Subject candidates include document title columns, so an activity
                            ' table that stores documents can also supply a subject.
                            .KOMM_Betreff = GetFieldName(vlKommFields, "BETREFF,Subject,Document_Title,DMS_Title")
                            .KOMM_Fertig = GetFieldName(vlKommFields, "FERTIGSTELLUNG,DateTime_completed")
                            .KOMM_ErledigtVon = GetFieldName(vlKommFields, "ERLEDIGT_DURCH,MIT_ERLEDIGT,User_completed")
                            .KOMM_Bemerkung = GetFieldName(vlKommFields, "BEMERKUNG,Comment,Document_Comment,DMS_FileComment")
                            .KOMM_Prio = GetFieldName(vlKommFields, "PRIO,PRIORITAET,Priority")
                            .KOMM_Status = GetFieldName(vlKommFields, "STATUS,ContactState,Status")
                            .KOMM_Kategorie = GetFieldName(vlKommFields, "KATEGORIE,Category")
                            .KOMM_LastCat = GetFieldName(vlKommFields, "LASTKAT")
                            .KOMM_Anhang = GetFieldName(vlKommFields, "ANHANG,ANHAENGE,Attachment,Attachments")
                            .KOMM_AnzahlAnhaenge = GetFieldName(vlKommFields, "ANZAHL_ANHAENGE,AttachmentCount")
                            .KOMM_Tn_Erf = GetFieldName(vlKommFields, "TN_ERF,OL_TN_ERF,Attendees_required")
                            .KOMM_Tn_Opt = GetFieldName(vlKommFields, "TN_OPT,OL_TN_OPT,Attendees_optional")
                            ' NAME is a candidate for the path. In a schema whose activity table
                            ' has a NAME column but no PFAD, that column becomes KOMM_Pfad.
                            .KOMM_Pfad = GetFieldName(vlKommFields, "PFAD,NAME,FilePath,Document_FileLink")
                            .KOMM_BLOB = GetFieldName(vlKommFields, "BLOB,Document")
                            .KOMM_Datei = GetFieldName(vlKommFields, "DATEI,Document_FileName,DMS_FileName")
                            .KOMM_Ort = GetFieldName(vlKommFields, "ORT,Location")
                            ' KOMM_Typ and KOMM_Dir are needed later when TypDirModel is 1. There
                            ' they become the column names for types and directions.
                            .KOMM_Typ = GetFieldName(vlKommFields, "RECID_TYP,TYP,Type,ActivityType")
                            .KOMM_Dir = GetFieldName(vlKommFields, "RECID_RICHTUNGEN,RICHTUNG,Direction")
                            ' This company reference list appears word for word in the category,
                            ' distribution and link sections. A new company table name has to be
                            ' added to each copy to be found everywhere.
                            .KOMM_SID_Firma = GetFieldName(vlKommFields, "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                            ' ContactID is a candidate for the person reference here and in the
                            ' category, distribution and link sections.
                            .KOMM_SID_Pers = GetFieldName(vlKommFields, "RECID_PERSONEN,PersonID,ContactID")
                            ' Candidates mix user name columns with an employee record reference,
                            ' so KOMM_REL_Emp may name either kind of column depending on the
                            ' schema.
                            .KOMM_REL_Emp = GetFieldName(vlKommFields, "CRMUSERNAME,CRMUSER,RECID_MITARBEITER,Responsible,User")
                            .KOMM_REL_Deleg = GetFieldName(vlKommFields, "CRMUSERNAME_DELEGIERT,RECID_DELEGIERT,DELEGIERT,User_delegated")
                            ' This is a reference from one activity to another activity record,
                            ' searched among the activity table's own columns.
                            .KOMM_RECID_KOMM = GetFieldName(vlKommFields, "RECID_KOMMUNIKATIONEN,RECID_KOMMUNIKATION,RECID_AKTIVITAETEN,RECID_AKTIVITATET")
                            ' The four audit columns use the same candidate lists in every table
                            ' section below.
                            .KOMM_ErfDat = GetFieldName(vlKommFields, "ERFDAT,CreatedOn")
                            .KOMM_ErfUser = GetFieldName(vlKommFields, "ERFUSER,CreatedBy")
                            .KOMM_LastDat = GetFieldName(vlKommFields, "LASTDAT,L_DAT,ModifiedOn")
                            .KOMM_LastUser = GetFieldName(vlKommFields, "LASTUSER,L_USER,ModifiedBy")

                            ' PRIO
                            .Table_PRIO = strTable
                            ' Prio_Name reuses the activity column found above. If KOMM_Prio came
                            ' back empty, Prio_Name is empty too.
                            .Prio_Name = .KOMM_Prio
                            ' vlPrios receives the priority values. The three lookups that follow
                            ' search these values, not column names.
                            FillValues("Priority", vlPrios)
                            ' The bare numbers cover schemas that store priority as a number with
                            ' 1 as the highest. Low tries 5, normal tries 3 and high tries 1.
                            .Prio_Low = GetFieldName(vlPrios, "1 = niedrig,niedrig,Niedrig,5,low,Low")
                            ' The text form "2 = normal" comes first. A schema that stores that
                            ' exact text matches it before the bare words are tried.
                            .Prio_Normal = GetFieldName(vlPrios, "2 = normal,normal,Normal,3,default,Default")
                            .Prio_High = GetFieldName(vlPrios, "3 = hoch,hoch,Hoch,1,high,High")

                            ' STATUS
                            .Table_STATUS = strTable
                            ' Status_Name likewise takes the column already found for KOMM_Status.
                            .Status_Name = .KOMM_Status
                            FillValues("States", vlStates)
                            ' Every state list starts with the numbered text form, such as "0 =
                            ' nicht begonnen", and then tries plain German and English words.
                            .State_NotStarted = GetFieldName(vlStates, "0 = nicht begonnen,nicht begonnen,Nicht begonnen,4,open,Open,not started,Not started")
                            .State_InProgress = GetFieldName(vlStates, "1 = In Bearbeitung,in Bearbeitung,4,in progress,In progress")
                            ' Complete also accepts done and completed spellings in both cases.
                            .State_Complete = GetFieldName(vlStates, "2 = erledigt,erledigt,Erledigt,3,done,Done,complete,Complete,completed,Completed")
                            .State_Waiting = GetFieldName(vlStates, "3 = warten,warten,Warten,wartend,Wartend,4,waiting,Waiting,wait,Wait")
                            .State_Deferred = GetFieldName(vlStates, "4 = zurückgestellt,zurückgestellt,Zurückgestellt,4,deferred,Deferred")

                            ' assign default value if key field has not been defined
                            If .State_Waiting.Length = 0 Then
                                ' If no waiting value was found, the numbered text form is written
                                ' directly. State_Waiting then never stays empty after this block.
                                .State_Waiting = "3 = warten"
                            End If
                            If .State_Deferred.Length = 0 Then
                                ' Deferred gets the same fallback, and these two states are the
                                ' only ones that get one. NotStarted, InProgress and Complete stay
                                ' empty when nothing matches.
                                .State_Deferred = "4 = zurückgestellt"
                            End If

                            ' assign from KOMMUNIKATION
                            If .TypDirModel = 1 Then
                                ' TYPE
                                .Table_TYP = strTable
                                ' Type_Name becomes the type column of the activity table. Type_ID
                                ' is not assigned in this branch and keeps the value
                                ' Reset_DataModel left.
                                .Type_Name = .KOMM_Typ
                                FillValues("Type", vlTypes)
                                ' This branch uses GetFieldName on the values in vlTypes, while
                                ' model 0 uses GetValuedName and GetValuedID.
                                .TypeID_Mail_Disp = GetFieldName(vlTypes, "Mail,EMail,E-Mail,eMail")
                                ' In this model the activity column stores the text value itself,
                                ' so the ID and the display value are the same string.
                                .TypeID_Mail = .TypeID_Mail_Disp
                                ' Appointment and task follow the same rule as mail: the display
                                ' value found is copied into the ID.
                                .TypeID_Appt_Disp = GetFieldName(vlTypes, "Termin,Appointment")
                                .TypeID_Appt = .TypeID_Appt_Disp
                                .TypeID_Task_Disp = GetFieldName(vlTypes, "Aufgabe,ToDo,Todo,Task")
                                .TypeID_Task = .TypeID_Task_Disp

                                ' DIRECTION
                                .Table_DIRECTION = strTable
                                ' DIR_Name becomes the direction column of the activity table.
                                ' DIR_ID is not assigned in this branch.
                                .DIR_Name = .KOMM_Dir
                                FillValues("Direction", vlDirections)
                                ' The model 1 direction candidates add lower-case English forms
                                ' that the model 0 lists do not have.
                                .TypeID_DirInBound_Disp = GetFieldName(vlDirections, "eingehend,Eingehend,Inbound,inbound")
                                .TypeID_DirInBound = .TypeID_DirInBound_Disp
                                .TypeID_DirOutBound_Disp = GetFieldName(vlDirections, "ausgehend,Ausgehend,Outbound,outbound")
                                .TypeID_DirOutBound = .TypeID_DirOutBound_Disp
                                ' The internal candidates here differ from the model 0 list,
                                ' adding Inhouse and Personally spellings.
                                .TypeID_DirInternal_Disp = GetFieldName(vlDirections, "intern,Intern,im Hause,Im Hause,persönlich,Persönlich,Inhouse,inhouse,Personally,personally")
                                .TypeID_DirInternal = .TypeID_DirInternal_Disp
                            End If

                            ' Table_KOMMUNIKATION keeps the table name after strTable is cleared.
                            ' The link section tests that setting, not strTable.
                            strTable = ""
                        End If

                        ' KATEGORIEN
                        If GetTableName("KATEGORIEN") = "KATEGORIEN" AndAlso _
                            GetTableName("zKATEGORIEN") = "zKATEGORIEN" Then
                            ' This block runs only when each call returns its name exactly as
                            ' written. Any other result, including empty, skips the block and
                            ' leaves the category settings as the reset left them.
                            strTable = "KATEGORIEN"
                            Fill_FieldList(strTable, vlCatFields)
                            ' CategoryModel is set to 1 only here, when both category tables were
                            ' found.
                            .CategoryModel = 1
                            ' The category columns are looked up in vlCatFields, which was filled
                            ' from KATEGORIEN on the line above.
                            .Table_Categories = strTable
                            .CategorySID = GetFieldName(vlCatFields, "SID_KATEGORIEN,ID")
                            .CategoryName = GetFieldName(vlCatFields, "BEZEICHNUNG,Description_DE,Description")
                            ' The four flag columns carry German and English candidates: mail,
                            ' appointment, task and contact.
                            .Categorie_IsMail = GetFieldName(vlCatFields, "MAILKATEGORIE,Mail")
                            .Categorie_IsAppt = GetFieldName(vlCatFields, "TERMINKATEGORIE,Appointment")
                            .Categorie_IsTask = GetFieldName(vlCatFields, "AUFGABENKATEGORIE,Task")
                            .Categorie_IsContact = GetFieldName(vlCatFields, "KONTAKTKATEGORIE,Contact")

                            ' KATEGORIEN-Zuordnungen
                            strTable = "zKATEGORIEN"
                            ' The assignment table gets its own list, vlCatAssFields, so its
                            ' reference columns are not searched among the category columns.
                            Fill_FieldList(strTable, vlCatAssFields)
                            .Table_CategoryAss = strTable
                            .CategoryAssSID = GetFieldName(vlCatAssFields, "SID_zKATEGORIEN,ID")
                            ' CategoryAssRECID_Cat links an assignment row to a category. The next
                            ' lines find its links to activities, companies and persons.
                            .CategoryAssRECID_Cat = GetFieldName(vlCatAssFields, "RECID_KATEGORIEN,CategoryID")
                            ' ContactID appears here and in the person list two lines down. A
                            ' schema whose only matching column is ContactID may map both settings
                            ' to it.
                            .CategoryAssRECID_Comm = GetFieldName(vlCatAssFields, "RECID_KOMMUNIKATIONEN,RECID_KOMMUNIKATION,RECID_AKTIVITAETEN,RECID_AKTIVITAET,ActivityID,ContactID")
                            .CategoryAssRECID_A = GetFieldName(vlCatAssFields, "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                            .CategoryAssRECID_P = GetFieldName(vlCatAssFields, "RECID_PERSONEN,PersonID,ContactID")
                            .CategoryAssCreated = GetFieldName(vlCatAssFields, "ERFDAT,CreatedOn")
                            .CategoryAssCreator = GetFieldName(vlCatAssFields, "ERFUSER,CreatedBy")
                            .CategoryAssEdited = GetFieldName(vlCatAssFields, "LASTDAT,L_DAT,ModifiedOn")
                            .CategoryAssEditor = GetFieldName(vlCatAssFields, "LASTUSER,L_USER,ModifiedBy")
                            ' strTable is cleared again so the sections below each start with no
                            ' table name.
                            strTable = ""
                        End If

                        ' MAILADRESSEN
                        If GetTableName("MAILADRESSEN") = "MAILADRESSEN" Then
                            ' Like the categories, the mail address table is accepted only when
                            ' GetTableName returns the exact name MAILADRESSEN.
                            strTable = "MAILADRESSEN"
                            Fill_FieldList(strTable, vlMailAddrFields)
                            ' MailAddressModel is set to 1 only in this block. Without the table
                            ' it keeps the value from the reset.
                            .MailAddressModel = 1
                            .Table_MAILADDRESSES = strTable
                            ' Each of these three settings has one candidate. A column with a
                            ' different name leaves it empty.
                            .MAILADDRESSES_SrcTable = GetFieldName(vlMailAddrFields, "TABELLE")
                            .MAILADDRESSES_SrcSID = GetFieldName(vlMailAddrFields, "SID")
                            .MAILADDRESSES_Mail = GetFieldName(vlMailAddrFields, "EMAIL")
                            strTable = ""
                        End If

                        ' COUNTRY LIST
                        strTable = GetTableName("LAENDER,LAND,Countries")
                        ' The country block runs only when one of the three names is found.
                        If Not strTable.Trim.Length = 0 Then
                            Fill_FieldList(strTable, vlCountryFields)
                            .Table_LAND = strTable
                            ' The long name accepts BEZEICHNUNG first. The short name accepts
                            ' LAND, which is also among the long-name candidates.
                            .LAND_Lang = GetFieldName(vlCountryFields, "BEZEICHNUNG,LAND_LANG,Description_DE")
                            .LAND_kurz = GetFieldName(vlCountryFields, "LAND,Code")
                            strTable = ""
                        End If

                        ' EMPLOYEES/USERS
                        strTable = GetTableName("MITARBEITER,cmbt_View_Users")
                        ' A view name is accepted among the candidates. GetTableName is given it
                        ' just like a table name.
                        If Not strTable.Trim.Length = 0 Then
                            Fill_FieldList(strTable, vlEmpFields)
                            .Table_EMP = strTable
                            ' EMP_SID tries ResponsibleID before the generic ID.
                            .EMP_SID = GetFieldName(vlEmpFields, "SID_MITARBEITER,ResponsibleID,ID")
                            ' The user name candidates overlap those used for KOMM_REL_Emp. That
                            ' lets an activity's employee value and the employee table refer to
                            ' the same kind of column.
                            .EMP_UserName = GetFieldName(vlEmpFields, "CRMUSERNAME,CRMUSER,LoginName,User,Responsible")
                            .EMP_Anrede = GetFieldName(vlEmpFields, "ANREDE,Title")
                            .EMP_Titel = GetFieldName(vlEmpFields, "TITEL")
                            .EMP_Vorname = GetFieldName(vlEmpFields, "VORNAME,FirstName")
                            .EMP_Name = GetFieldName(vlEmpFields, "NAME,LastName")
                            ' Mail tries EMAIL1 before EMAIL, so a numbered first address wins
                            ' when both exist.
                            .EMP_Mail = GetFieldName(vlEmpFields, "EMAIL1,EMAIL,Email,Email2")
                            .EMP_Funktion = GetFieldName(vlEmpFields, "FUNKTION,Department")
                            .EMP_Grad = GetFieldName(vlEmpFields, "GRAD")
                            ' strTable is cleared before the person lookup.
                            strTable = ""
                        End If

                        ' PERSONEN / Contacts
                        strTable = GetTableName("PERSONEN,Persons,Contacts")
                        ' Contacts is also a candidate for the activity table above. A schema
                        ' where it is the only match fills both roles with the same table.
                        If Not strTable.Trim.Length = 0 Then
                            Fill_FieldList(strTable, vlPersFields)
                            .Table_PERSONEN = strTable
                            .PERS_SID = GetFieldName(vlPersFields, "SID_PERSONEN,ID")
                            ' The person identifier has only KUNDENNUMM as its candidate.
                            .PERS_Kennung = GetFieldName(vlPersFields, "KUNDENNUMM")
                            .PERS_Anrede = GetFieldName(vlPersFields, "ANREDE,Salutation")
                            .PERS_Titel = GetFieldName(vlPersFields, "TITEL,Title")
                            .PERS_Grade = GetFieldName(vlPersFields, "AKAD_GRAD,AKAD_TITEL")
                            .PERS_Vorname = GetFieldName(vlPersFields, "VORNAME,Firstname")
                            ' NAME and Name are both listed. The second entry covers a mixed-case
                            ' column name if GetFieldName compares with case.
                            .PERS_Name = GetFieldName(vlPersFields, "NAME,Name")
                            .PERS_Briefanrede = GetFieldName(vlPersFields, "BRIEFANREDE,ANREDEBRF,SalutationLetter")
                            .PERS_Grad = GetFieldName(vlPersFields, "GRAD,BERUF")
                            .PERS_Position = GetFieldName(vlPersFields, "FUNKTION,POSITION,Position")
                            .PERS_Abteilung = GetFieldName(vlPersFields, "ABTEILUNG,Department")
                            .PERS_Geburtstag = GetFieldName(vlPersFields, "GEBURTSDATUM,GEBURTSTAG,Birthday")
                            .PERS_Sprache = GetFieldName(vlPersFields, "SPRACHE,SPRACHE_BEZEICHNUNG,Language")
                            ' The photo column is held in a local first so the type check below
                            ' can reject it before it reaches PERS_Foto.
                            Dim strFoto As String = GetFieldName(vlPersFields, "FOTO,Photo")
                            ' A photo column of a type IsSupportedFieldType rejects is dropped.
                            ' PERS_Foto is then empty rather than mapped to that column.
                            If Not IsSupportedFieldType("Foto", strTable, strFoto) Then strFoto = ""
                            .PERS_Foto = strFoto
                            .PERS_Bemerkung = GetFieldName(vlPersFields, "BEMERKUNG,Note")
                            ' Mobile candidates fall back to a private mobile column when no
                            ' business one exists.
                            .PERS_Mobil = GetFieldName(vlPersFields, "MOBIL1,MOBIL,MobilePhone,MobilePhone_Private")
                            .PERS_Telefon = GetFieldName(vlPersFields, "TELEFON1,TELEFON,Phone")
                            .PERS_Telefax = GetFieldName(vlPersFields, "TELEFAX1,TELEFAX,Fax,FAX")
                            .PERS_Mail = GetFieldName(vlPersFields, "EMAIL1,EMAIL,MAIL,Email,Email2")
                            .PERS_PRIV_Strasse = GetFieldName(vlPersFields, "PRIVATSTRASSE,Street_Private")
                            .PERS_PRIV_Postfach = GetFieldName(vlPersFields, "PRIVATPOSTFACH,POBox_Private")
                            ' The longer PRIVATPLZZ is listed before PRIVATPLZ, and the same order
                            ' appears for the visit and company postal codes.
                            .PERS_PRIV_PLZ = GetFieldName(vlPersFields, "PRIVATPLZZ,PRIVATPLZ,ZIP_Private")
                            .PERS_PRIV_Ort = GetFieldName(vlPersFields, "PRIVATORT,City_Private")
                            .PERS_PRIV_Land = GetFieldName(vlPersFields, "PRIVATLAND,Country_Private")
                            .PERS_PRIV_Telefon = GetFieldName(vlPersFields, "PRIVATTELEFON,TELEFONP")
                            .PERS_PRIV_Telefax = GetFieldName(vlPersFields, "PRIVATTELEFAX")
                            .PERS_PRIV_Web = GetFieldName(vlPersFields, "INTERNET,Internet")
                            ' The other-address settings map visit address columns, each from one
                            ' German candidate only.
                            .PERS_SONST_Strasse = GetFieldName(vlPersFields, "BESUCHSTRASSE")
                            .PERS_SONST_Postfach = GetFieldName(vlPersFields, "BESUCHPOSTFACH")
                            .PERS_SONST_PLZ = GetFieldName(vlPersFields, "BESUCHPLZZ,BESUCHPLZ")
                            .PERS_SONST_Ort = GetFieldName(vlPersFields, "BESUCHORT")
                            .PERS_SONST_Land = GetFieldName(vlPersFields, "BESUCHLAND")
                            .PERS_Kategorie = GetFieldName(vlPersFields, "KATEGORIE,Category")
                            .PERS_LastCat = GetFieldName(vlPersFields, "LASTKAT")
                            .PERS_ErfDat = GetFieldName(vlPersFields, "ERFDAT,CreatedOn")
                            .PERS_ErfUser = GetFieldName(vlPersFields, "ERFUSER,CreatedBy")
                            .PERS_LastDat = GetFieldName(vlPersFields, "LASTDAT,L_DAT,ModifiedOn")
                            .PERS_LastUser = GetFieldName(vlPersFields, "LASTUSER,L_USER,ModifiedBy")
                            ' PERS_SID_Firma links a person to a company using the shared company
                            ' reference list.
                            .PERS_SID_Firma = GetFieldName(vlPersFields, "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                            ' Persons try AccountMngr where activities try Responsible. Otherwise
                            ' the employee candidates match the activity list.
                            .PERS_REL_Emp = GetFieldName(vlPersFields, "CRMUSERNAME,CRMUSER,RECID_MITARBEITER,AccountMngr,User")
                            ' MOBIL2 is the only candidate for the car phone setting.
                            .PERS_AutoTelefon = GetFieldName(vlPersFields, "MOBIL2")
                            .PERS_PRIV_Bundesland = GetFieldName(vlPersFields, "PRIVATBUNDESLAND,State_Private")
                            .PERS_SONST_Bundesland = GetFieldName(vlPersFields, "BESUCHBUNDESLAND")
                            ' strTable is cleared before the company lookup.
                            strTable = ""
                        End If

                        ' FIRMEN / Companies
                        strTable = GetTableName("FIRMEN,ORGANISATIONEN,INSTITUTIONEN,EINRICHTUNGEN,UNTERNEHMEN,ADRESSEN,Companies")
                        ' ADRESSEN is among the company table candidates, which matches the
                        ' RECID_ADRESSEN entries in every company reference list.
                        If Not strTable.Trim.Length = 0 Then
                            Fill_FieldList(strTable, vlFirmFields)
                            .Table_FIRMEN = strTable
                            ' The primary key candidates mirror the company reference list, using
                            ' the SID_ prefix instead of RECID_.
                            .FIRM_SID = GetFieldName(vlFirmFields, "SID_FIRMEN,SID_FIRMA,SID_ADRESSEN,SID_ADRESSE,SID_ORGANISATIONEN,SID_ORGANISATION,SID_INSTITUTIONEN,SID_INSTITUTION,SID_EINRICHTUNGEN,SID_EINRICHTUNG,SID_UNTERNEHMEN,ID")
                            ' KUNDENNUMM feeds both FIRM_Kennung and FIRM_Number. FIRM_Number
                            ' further down also accepts CustomerNo.
                            .FIRM_Kennung = GetFieldName(vlFirmFields, "KUNDENNUMM")
                            ' The first name line accepts the bare or numbered form of each name.
                            ' The next two lines accept only the numbered forms 2 and 3.
                            .FIRM_Firma1 = GetFieldName(vlFirmFields, "FIRMA,FIRMA1,ORGANISATION,ORGANISATION1,INSTITUTION,INSTITUTION1,EINRICHTUNG,EINRICHTUNG1,UNTERNEHMEN,UNTERNEHMEN1,NAME,NAME1,Company,Company1")
                            .FIRM_Firma2 = GetFieldName(vlFirmFields, "FIRMA2,ORGANISATION2,INSTITUTION2,EINRICHTUNG2,UNTERNEHMEN2,NAME2,Company2")
                            .FIRM_Firma3 = GetFieldName(vlFirmFields, "FIRMA3,ORGANISATION3,INSTITUTION3,EINRICHTUNG3,UNTERNEHMEN3,NAME3,Company3")
                            .FIRM_Strasse = GetFieldName(vlFirmFields, "STRASSE,Street")
                            .FIRM_Postfach = GetFieldName(vlFirmFields, "POSTFACH,POBox")
                            .FIRM_PLZ = GetFieldName(vlFirmFields, "PLZZ,PLZ,ZIP")
                            .FIRM_Ort = GetFieldName(vlFirmFields, "ORT,City")
                            ' FIRM_Land is a column of the company table. It is separate from the
                            ' country table mapped above.
                            .FIRM_Land = GetFieldName(vlFirmFields, "LAND,Country")
                            .FIRM_Telefon1 = GetFieldName(vlFirmFields, "TELEFON1,TELEFON,Phone")
                            .FIRM_Telefon2 = GetFieldName(vlFirmFields, "TELEFON2,Phone2")
                            .FIRM_Telefax1 = GetFieldName(vlFirmFields, "TELEFAX1,TELEFAX,Fax,FAX")
                            .FIRM_Mail = GetFieldName(vlFirmFields, "EMAIL1,EMAIL,MAIL,Email")
                            .FIRM_Web = GetFieldName(vlFirmFields, "INTERNET,Internet")
                            .FIRM_Bemerkung = GetFieldName(vlFirmFields, "BEMERKUNG,Note")
                            .FIRM_Kategorie = GetFieldName(vlFirmFields, "KATEGORIE,Category")
                            .FIRM_LastCat = GetFieldName(vlFirmFields, "LASTKAT")
                            .FIRM_Number = GetFieldName(vlFirmFields, "KUNDENNUMM,CustomerNo")
                            .FIRM_ErfDat = GetFieldName(vlFirmFields, "ERFDAT,CreatedOn")
                            .FIRM_ErfUser = GetFieldName(vlFirmFields, "ERFUSER,CreatedBy")
                            .FIRM_LastDat = GetFieldName(vlFirmFields, "LASTDAT,L_DAT,ModifiedOn")
                            .FIRM_LastUser = GetFieldName(vlFirmFields, "LASTUSER,L_USER,ModifiedBy")
                            ' The company employee reference uses the same candidates as the
                            ' person one.
                            .FIRM_REL_Emp = GetFieldName(vlFirmFields, "CRMUSERNAME,CRMUSER,RECID_MITARBEITER,AccountMngr,User")
                            .FIRM_Bundesland = GetFieldName(vlFirmFields, "BUNDESLAND,State")
                            ' strTable is cleared before the distribution list lookup.
                            strTable = ""
                        End If

                        ' VERTEILER DISTRIBUTIONLISTS
                        If HasDistributionView AndAlso GetTableName("VERTEILER") = "VERTEILER" AndAlso _
                            GetTableName("zVERTEILER") = "zVERTEILER" Then
                            ' Distribution lists need three things: the distribution view, and
                            ' both table names returned exactly.
                            strTable = "VERTEILER"
                            Fill_FieldList(strTable, vlVertFields)
                            .Table_VERTEILER = strTable
                            .VERT_SID = GetFieldName(vlVertFields, "SID_VERTEILER,ID")
                            ' The first candidate carries a leading space after its comma.
                            ' GetFieldName receives it as part of the candidate string.
                            .VERT_Name = GetFieldName(vlVertFields, "VERTEILERBEZEICHNUNG, BEZEICHNUNG,Description_DE,Description")
                            .VERT_ErfDat = GetFieldName(vlVertFields, "ERFDAT,CreatedOn")
                            .VERT_ErfUser = GetFieldName(vlVertFields, "ERFUSER,CreatedBy")
                            .VERT_LastDat = GetFieldName(vlVertFields, "LASTDAT,L_DAT,ModifiedOn")
                            .VERT_LastUser = GetFieldName(vlVertFields, "LASTUSER,L_USER,ModifiedBy")

                            ' VERTEILER-Zuordnungen
                            strTable = "zVERTEILER"
                            ' The assignment table fills vlVertAssFields. The remaining
                            ' distribution settings search that list.
                            Fill_FieldList(strTable, vlVertAssFields)
                            .Table_zVERTEILER = strTable
                            .zVERT_SID = GetFieldName(vlVertAssFields, "SID_zVERTEILER,ID")
                            ' RECID_VERTEILER is the only candidate that joins an assignment to
                            ' its list.
                            .zVERT_RECID_Vert = GetFieldName(vlVertAssFields, "RECID_VERTEILER")
                            ' Distribution assignments reference companies and persons with the
                            ' shared candidate lists.
                            .zVERT_SID_Firma = GetFieldName(vlVertAssFields, "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                            .zVERT_SID_Pers = GetFieldName(vlVertAssFields, "RECID_PERSONEN,PersonID,ContactID")
                            .zVERT_ErfDat = GetFieldName(vlVertAssFields, "ERFDAT,CreatedOn")
                            .zVERT_ErfUser = GetFieldName(vlVertAssFields, "ERFUSER,CreatedBy")
                            .zVERT_LastDat = GetFieldName(vlVertAssFields, "LASTDAT,L_DAT,ModifiedOn")
                            .zVERT_LastUser = GetFieldName(vlVertAssFields, "LASTUSER,L_USER,ModifiedBy")
                            ' strTable is cleared before the link section, which sets it again for
                            ' every link kind.
                            strTable = ""

                        End If

                        ' KOMMUNIKATION-LINKS
                        If Not .Table_KOMMUNIKATION.Trim.Length = 0 Then
                            ' intI is the next free link slot, and each detected link kind takes
                            ' the next one. Slot numbers therefore depend on which tables exist.
                            ' With campaigns and projects but no actions, campaigns get slot 1,
                            ' projects slot 2, and intI ends at 3. At most five kinds are checked,
                            ' which stays within the ten slots cleared above.
                            Dim intI As Integer = 1 ' counter

                            ' CAMPAIGNS
                            If Not GetcRMLinkViewName("CampaignView").Length = 0 AndAlso _
                                Not GetcRMLinkViewName("Campaign_zView").Length = 0 AndAlso _
                                Not GetFieldName(vlKommFields, "RECID_zKAMPAGNEN,RECID_ZKAMPAGNEN,RECID_KAMPAGNENBUCHUNGEN,CampaignAssID,RECID_KAMPAGNEN,RECID_KAMPAGNEN,CampaignID").Length = 0 AndAlso _
                                Not GetTableName("KAMPAGNEN,KAMAPGEN,Campaigns").Length = 0 AndAlso _
                                Not GetTableName("zKAMPAGNEN,ZKAMPAGNEN,Z_KAMPAGNEN,KAMPAGNENBUCHUNGEN,CampaignAssignment").Length = 0 Then

                                ' 1. KAMPAGNE
                                strTable = GetTableName("KAMPAGNEN,KAMAPGEN,Campaigns")
                                ' intI selects which of the ten slot lists receives the campaign
                                ' table columns.
                                Fill_FieldList(strTable, vlLinkMainFields(intI))
                                ' This uses the same candidate list as the condition above, so
                                ' this column is already known to be non-empty.
                                .KOMM_SID_Link(intI) = GetFieldName(vlKommFields, "RECID_zKAMPAGNEN,RECID_ZKAMPAGNEN,RECID_KAMPAGNENBUCHUNGEN,CampaignAssID,RECID_KAMPAGNEN,RECID_KAMPAGNEN,CampaignID")


                                ' Link views are assigned only when a local or network cRM path is
                                ' set. The trimmed, joined paths are empty exactly when neither is
                                ' set. Without a path this slot's view is not touched here.
                                If Not (.cRM_LocalPath.Trim & .cRM_NetPath.Trim).Length = 0 Then
                                    ' Both the main view and the sub view of this slot come from
                                    ' the campaign view lookups already checked in the condition.
                                    .cRM_LinkView(intI) = GetcRMLinkViewName("CampaignView")
                                    .cRM_LinkSubView(intI) = GetcRMLinkViewName("Campaign_zView")
                                End If


                                ' The display names come from culture strings, so they follow the
                                ' user interface language.
                                .LINK_Name_Plural(intI) = GetCultureString("001038")
                                .LINK_Name_Singular(intI) = GetCultureString("001037")
                                ' The pattern matches a tag such as "[K:ABC]" and captures "ABC",
                                ' stopping before the next "[". The letter K marks campaigns, A
                                ' marks actions and P marks projects.
                                .LINK_Pattern(intI) = "\[K:([^\[]+)\]"

                                ' Model 1 links go through an assignment table: the main table
                                ' holds the record and the sub table joins it to companies and
                                ' persons. Model 0 links (PROJEKTE, support, lead management) take
                                ' the company and person columns from the main table itself and
                                ' set no sub table.
                                .LINK_Model(intI) = 1
                                ' LINK_Main_Table keeps the campaign table name before strTable is
                                ' switched to the assignment table further down.
                                .LINK_Main_Table(intI) = strTable
                                ' Main ID, identifier, completion and info columns are all
                                ' searched in the main list of this slot.
                                .LINK_Main_ID(intI) = GetFieldName(vlLinkMainFields(intI), "SID_KAMPAGNEN,ID")
                                .LINK_Identifier(intI) = GetFieldName(vlLinkMainFields(intI), "KAMPAGNEN_CODE,KAMPAGNE,K_NAME,CampaignName,CampaignShort")
                                .LINK_Complete(intI) = GetFieldName(vlLinkMainFields(intI), "ABGESCHLOSSEN,BEENDET,ERLEDIGT,Ended,Complete, Completed")
                                ' This tests the name GetTableName returned for the main table,
                                ' and chooses between English and German Info1 candidates.
                                If strTable = "Campaigns" Then
                                    ' The identifier column is left out of the Info1 candidates so
                                    ' Info1 does not pick the same column. With identifier
                                    ' "CampaignShort" the candidates are "Start,Type"; otherwise
                                    ' they are "CampaignShort,Start,Type".
                                    .LINK_Info1(intI) = GetFieldName(vlLinkMainFields(intI), IIf(.LINK_Identifier(intI) = "CampaignShort", "", "CampaignShort,") & "Start,Type")
                                Else
                                    ' On German schemas KAMPAGNE is tried first unless it is
                                    ' already the identifier, and then BEGINN and K_BEGINN.
                                    .LINK_Info1(intI) = GetFieldName(vlLinkMainFields(intI), IIf(.LINK_Identifier(intI) = "KAMPAGNE", "", "KAMPAGNE,") & "BEGINN,K_BEGINN")
                                End If

                                ' 1. KAMPAGNENBUCHUNGEN
                                strTable = GetTableName("zKAMPAGNEN,ZKAMPAGNEN,Z_KAMPAGNEN,KAMPAGNENBUCHUNGEN,CampaignAssignment")
                                ' strTable now holds the assignment table. The sub list and the ID
                                ' list of this slot are both filled from it.
                                Fill_FieldList(strTable, vlLinkSubFields(intI))
                                ' For model 1 kinds the ID field list is filled from the
                                ' assignment table. Model 0 kinds fill it from the main table
                                ' instead.
                                Fill_FieldList(strTable, vlLinkIDFields(intI))
                                ' The assignment table is stored as the sub table. Its columns
                                ' supply the sub ID, the main reference and the company and person
                                ' references.
                                .LINK_Sub_Table(intI) = strTable
                                .LINK_Sub_ID(intI) = GetFieldName(vlLinkSubFields(intI), "SID_zKAMPAGNEN,SID_ZKAMPAGNEN,SID_KAMPAGNENBUCHUNGEN,ID")
                                ' This column joins an assignment row back to its campaign in the
                                ' main table.
                                .LINK_Sub_MAINID(intI) = GetFieldName(vlLinkSubFields(intI), "RECID_KAMPAGNEN,RECID_KAMPAGNE,RECID_KAMAPGEN,RECID_KAMAPGE,CampaignID")
                                .LINK_FIRMID(intI) = GetFieldName(vlLinkSubFields(intI), "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                                .LINK_PERSID(intI) = GetFieldName(vlLinkSubFields(intI), "RECID_PERSONEN,PersonID,ContactID")
                                ' intI grows only inside a kind's block, so a kind that is not
                                ' detected takes no slot.
                                intI += 1
                            End If

                            ' ACTIONS
                            If Not GetcRMLinkViewName("ActionView").Length = 0 AndAlso _
                                Not GetcRMLinkViewName("Action_zView").Length = 0 AndAlso _
                                Not GetFieldName(vlKommFields, "RECID_AKTIONSZUORDNUNGEN,RECID_AKTIONSZUORDNUNG,RECID_zAKTIONEN,RECID_AKTIONEN").Length = 0 AndAlso _
                                Not GetTableName("AKTIONEN").Length = 0 AndAlso _
                                Not GetTableName("AKTIONSZUORDNUNGEN,AKTIONSZUORDNUNG,zAKTIONEN").Length = 0 Then

                                ' 1. AKTIONSVORLAGEN
                                strTable = GetTableName("AKTIONEN")
                                ' Actions take the next free slot. That is 1 when no campaign was
                                ' found, or 2 when one was.
                                Fill_FieldList(strTable, vlLinkMainFields(intI))
                                ' This uses the same candidate list as the action condition, so it
                                ' cannot be empty here.
                                .KOMM_SID_Link(intI) = GetFieldName(vlKommFields, "RECID_AKTIONSZUORDNUNGEN,RECID_AKTIONSZUORDNUNG,RECID_zAKTIONEN,RECID_AKTIONEN")


                                ' Unlike the other kinds, this one explicitly clears both view
                                ' names for the slot when no cRM path is set.
                                If Not (.cRM_LocalPath.Trim & .cRM_NetPath.Trim).Length = 0 Then
                                    ' Both view names come from the lookups already checked in the
                                    ' action condition.
                                    .cRM_LinkView(intI) = GetcRMLinkViewName("ActionView")
                                    .cRM_LinkSubView(intI) = GetcRMLinkViewName("Action_zView")
                                Else
                                    ' With no path set, this kind writes empty view names for the
                                    ' slot.
                                    .cRM_LinkView(intI) = ""
                                    .cRM_LinkSubView(intI) = ""
                                End If
                                ' The action names are fixed German words rather than culture
                                ' strings, so they do not follow the interface language.
                                .LINK_Name_Plural(intI) = "Aktionen"
                                .LINK_Name_Singular(intI) = "Aktion"
                                ' Tags of the form "[A:code]" match this pattern, and the text
                                ' after the colon is captured.
                                .LINK_Pattern(intI) = "\[A:([^\[]+)\]"
                                ' Actions use an assignment table, so the sub table and its
                                ' columns are filled as they are for campaigns.
                                .LINK_Model(intI) = 1
                                .LINK_Main_Table(intI) = strTable
                                ' The main ID accepts only the German forms SID_AKTIONEN and
                                ' SID_AKTION.
                                .LINK_Main_ID(intI) = GetFieldName(vlLinkMainFields(intI), "SID_AKTIONEN,SID_AKTION")
                                .LINK_Identifier(intI) = GetFieldName(vlLinkMainFields(intI), "AKTIONSCODE,AKTION")
                                .LINK_Complete(intI) = GetFieldName(vlLinkMainFields(intI), "ABGESCHLOSSEN,BEENDET,ERLEDIGT")
                                ' Same rule: with identifier "AKTION" only "BEGINN" is tried,
                                ' otherwise "AKTION,BEGINN".
                                .LINK_Info1(intI) = GetFieldName(vlLinkMainFields(intI), IIf(.LINK_Identifier(intI) = "AKTION", "", "AKTION,") & "BEGINN")
                                ' 1. AKTIONSZUORDNUNGEN
                                strTable = GetTableName("AKTIONSZUORDNUNGEN,AKTIONSZUORDNUNG,zAKTIONEN")
                                ' Like campaigns, both the sub list and the ID list of this slot
                                ' come from the assignment table.
                                Fill_FieldList(strTable, vlLinkSubFields(intI))
                                Fill_FieldList(strTable, vlLinkIDFields(intI))
                                .LINK_Sub_Table(intI) = strTable
                                .LINK_Sub_ID(intI) = GetFieldName(vlLinkSubFields(intI), "SID_AKTIONSZUORDNUNGEN,SID_AKTIONSZUORDNUNG,SID_zAKTIONEN,SID_zAKTION")
                                ' The main reference accepts the plural and the singular action
                                ' names.
                                .LINK_Sub_MAINID(intI) = GetFieldName(vlLinkSubFields(intI), "RECID_AKTIONEN,RECID_AKTION")
                                .LINK_FIRMID(intI) = GetFieldName(vlLinkSubFields(intI), "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                                .LINK_PERSID(intI) = GetFieldName(vlLinkSubFields(intI), "RECID_PERSONEN,PersonID,ContactID")
                                ' After actions, intI points to the next slot the project kinds
                                ' can use.
                                intI += 1
                            End If

                            ' PROJECTS
                            If Not GetFieldName(vlKommFields, "RECID_PROJEKTE").Length = 0 AndAlso _
                                Not GetTableName("PROJEKTE").Length = 0 AndAlso _
                                Not GetcRMLinkViewName("ProjectView").Length = 0 Then
                                ' 1. PROJEKTE
                                strTable = "PROJEKTE"
                                ' PROJEKTE fills both the main list and the ID list of the slot,
                                ' because this model 0 kind has no assignment table.
                                Fill_FieldList(strTable, vlLinkMainFields(intI))
                                Fill_FieldList(strTable, vlLinkIDFields(intI))
                                ' The key column is written literally. The condition above already
                                ' required RECID_PROJEKTE among the activity fields.
                                .KOMM_SID_Link(intI) = "RECID_PROJEKTE"


                                ' Only the main view is set for PROJEKTE. cRM_LinkSubView for this
                                ' slot is not touched.
                                If Not (.cRM_LocalPath.Trim & .cRM_NetPath.Trim).Length = 0 Then
                                    .cRM_LinkView(intI) = GetcRMLinkViewName("ProjectView")
                                End If
                                ' Both project branches use the same culture strings and the same
                                ' P tag, so links of either branch look the same.
                                .LINK_Name_Plural(intI) = GetCultureString("001040")
                                .LINK_Name_Singular(intI) = GetCultureString("001039")
                                .LINK_Pattern(intI) = "\[P:([^\[]+)\]"

                                ' With model 0, LINK_Sub_Table, LINK_Sub_ID and LINK_Sub_MAINID
                                ' are not assigned for this slot.
                                .LINK_Model(intI) = 0
                                .LINK_Main_Table(intI) = strTable
                                ' Main ID, identifier and info each have only German candidates
                                ' here.
                                .LINK_Main_ID(intI) = GetFieldName(vlLinkMainFields(intI), "SID_PROJEKTE")
                                .LINK_Identifier(intI) = GetFieldName(vlLinkMainFields(intI), "PROJEKTNUMMER")
                                .LINK_Info1(intI) = GetFieldName(vlLinkMainFields(intI), "NAME_PROJEKT,PROJEKT")
                                .LINK_Complete(intI) = GetFieldName(vlLinkMainFields(intI), "ABGESCHLOSSEN,BEENDET,ERLEDIGT")
                                ' The company and person references are found in the project table
                                ' itself, not in an assignment table.
                                .LINK_FIRMID(intI) = GetFieldName(vlLinkMainFields(intI), "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                                .LINK_PERSID(intI) = GetFieldName(vlLinkMainFields(intI), "RECID_PERSONEN,PersonID,ContactID")
                                ' intI moves on to the next slot only after the PROJEKTE mapping
                                ' is complete.
                                intI += 1
                            ElseIf Not GetFieldName(vlKommFields, "ProjectAssID,ProjectID").Length = 0 AndAlso _
                                Not GetTableName("Projects").Length = 0 AndAlso _
                                Not GetTableName("ProjectAssignment").Length = 0 AndAlso _
                                Not GetcRMLinkViewName("ProjectView").Length = 0 AndAlso _
                                Not GetcRMLinkViewName("Project_zView").Length = 0 Then
                                ' 1. PROJECTS
                                strTable = "Projects"
                                ' Reached only when the PROJEKTE branch did not match, since this
                                ' is an ElseIf, so at most one project slot is ever used. Here the
                                ' main list is filled but the ID list is not.
                                Fill_FieldList(strTable, vlLinkMainFields(intI))

                                ' The key column may be the assignment ID or the project ID,
                                ' whichever GetFieldName finds among the activity columns.
                                .KOMM_SID_Link(intI) = GetFieldName(vlKommFields, "ProjectAssID,ProjectID")


                                ' This English project kind sets both views, unlike PROJEKTE.
                                If Not (.cRM_LocalPath.Trim & .cRM_NetPath.Trim).Length = 0 Then
                                    .cRM_LinkView(intI) = GetcRMLinkViewName("ProjectView")
                                    .cRM_LinkSubView(intI) = GetcRMLinkViewName("Project_zView")
                                End If
                                .LINK_Name_Plural(intI) = GetCultureString("001040")
                                .LINK_Name_Singular(intI) = GetCultureString("001039")
                                .LINK_Pattern(intI) = "\[P:([^\[]+)\]"

                                ' These English projects use model 1 with the ProjectAssignment
                                ' table as the sub table.
                                .LINK_Model(intI) = 1
                                .LINK_Main_Table(intI) = strTable
                                ' The main ID has the single candidate ID.
                                .LINK_Main_ID(intI) = GetFieldName(vlLinkMainFields(intI), "ID")
                                ' The identifier prefers ProjectShort and falls back to
                                ' ProjectName.
                                .LINK_Identifier(intI) = GetFieldName(vlLinkMainFields(intI), "ProjectShort,ProjectName")
                                ' Same rule: with identifier "ProjectName" only "Project" is
                                ' tried, otherwise "Project,ProjectName".
                                .LINK_Info1(intI) = GetFieldName(vlLinkMainFields(intI), "Project" & IIf(.LINK_Identifier(intI) = "ProjectName", "", ",ProjectName"))
                                .LINK_Complete(intI) = GetFieldName(vlLinkMainFields(intI), "Complete, Completed")

                                ' 1. ProjectAssignment
                                strTable = "ProjectAssignment"
                                ' The ID list of this slot is filled from the assignment table, as
                                ' for campaigns and actions.
                                Fill_FieldList(strTable, vlLinkSubFields(intI))
                                Fill_FieldList(strTable, vlLinkIDFields(intI))
                                .LINK_Sub_Table(intI) = strTable
                                .LINK_Sub_ID(intI) = GetFieldName(vlLinkSubFields(intI), "ID")
                                ' The main reference, company and person columns each use only
                                ' English candidates.
                                .LINK_Sub_MAINID(intI) = GetFieldName(vlLinkSubFields(intI), "ProjectID")
                                .LINK_FIRMID(intI) = GetFieldName(vlLinkSubFields(intI), "CompanyID")
                                .LINK_PERSID(intI) = GetFieldName(vlLinkSubFields(intI), "PersonID,ContactID")
                                ' After this, intI points to the slot the support kind can take.
                                intI += 1
                            End If


                            ' SUPPORT (SERVICE/BESCHWERDEN)
                            If Not GetFieldName(vlKommFields, "RECID_SUPPORT,RECID_SERVICE,ComplaintID").Length = 0 AndAlso _
                                Not GetTableName("SUPPORT,SERVICE,Complaints").Length = 0 AndAlso _
                                Not GetcRMLinkViewName("ServiceView").Length = 0 Then
                                ' The condition used the same candidates, so strTable here is the
                                ' support table already confirmed to exist.
                                strTable = GetTableName("SUPPORT,SERVICE,Complaints")
                                Fill_FieldList(strTable, vlLinkMainFields(intI))
                                ' Support is a model 0 kind, so its main table also supplies the
                                ' ID list.
                                Fill_FieldList(strTable, vlLinkIDFields(intI))

                                ' The activity column that refers to a support record. It is known
                                ' to be non-empty from the condition.
                                .KOMM_SID_Link(intI) = GetFieldName(vlKommFields, "RECID_SUPPORT,RECID_SERVICE,ComplaintID")


                                ' The service view is only assigned here when a path is set, and
                                ' the name selection below reads it.
                                If Not (.cRM_LocalPath.Trim & .cRM_NetPath.Trim).Length = 0 Then
                                    .cRM_LinkView(intI) = GetcRMLinkViewName("ServiceView")
                                End If
                                ' The display names follow the service view name. The view is
                                ' assigned only when a cRM path exists. An empty view name reaches
                                ' Case Else and becomes "Services"/"Service".
                                Select Case .cRM_LinkView(intI).ToUpper
                                    ' The comparison uses the upper-cased view name, so view names
                                    ' differing only in case choose the same branch.
                                    Case "SUPPORT"
                                        .LINK_Name_Plural(intI) = GetCultureString("001043")
                                        .LINK_Name_Singular(intI) = GetCultureString("001041")
                                    Case "SERVICE"
                                        .LINK_Name_Plural(intI) = "Services"
                                        .LINK_Name_Singular(intI) = "Service"
                                    ' Either the German or the English complaints view name picks
                                    ' the complaint culture strings.
                                    Case "BESCHWERDEN", "COMPLAINTS"
                                        .LINK_Name_Plural(intI) = GetCultureString("001044")
                                        .LINK_Name_Singular(intI) = GetCultureString("001043")
                                    Case Else
                                        ' An unrecognized view name is used as is for both the
                                        ' plural and the singular display name.
                                        .LINK_Name_Plural(intI) = .cRM_LinkView(intI)
                                        .LINK_Name_Singular(intI) = .cRM_LinkView(intI)
                                        If .LINK_Name_Plural(intI).Length = 0 Then .LINK_Name_Plural(intI) = "Services"
                                        If .LINK_Name_Singular(intI).Length = 0 Then .LINK_Name_Singular(intI) = "Service"
                                End Select

                                ' The tag letter is the upper-cased first character of the plural
                                ' name, so "Services" gives "\[S:([^\[]+)\]". The Case Else branch
                                ' above keeps the name from being empty, so Substring(0, 1) has a
                                ' character to take.
                                .LINK_Pattern(intI) = "\[" & .LINK_Name_Plural(intI).Substring(0, 1).ToUpper & ":([^\[]+)\]"

                                ' Support uses model 0, so no sub table is set and the company and
                                ' person columns come from the main table.
                                .LINK_Model(intI) = 0
                                .LINK_Main_Table(intI) = strTable
                                ' The main ID tries the German key names before the generic ID.
                                .LINK_Main_ID(intI) = GetFieldName(vlLinkMainFields(intI), "SID_SUPPORT,SID_SERVICE,ID")
                                .LINK_Identifier(intI) = GetFieldName(vlLinkMainFields(intI), "SUPPORTID,SERVICE_NR,Text")
                                ' Info1 takes the subject column on German schemas, or a level
                                ' column on English ones.
                                .LINK_Info1(intI) = GetFieldName(vlLinkMainFields(intI), "BETREFF,Level")
                                ' The completion flag mixes German and English candidates.
                                .LINK_Complete(intI) = GetFieldName(vlLinkMainFields(intI), "ABGESCHLOSSEN,BEENDET,ERLEDIGT,Complete, Completed,Ended")

                                ' Support records reference companies and persons directly from
                                ' their own table.
                                .LINK_FIRMID(intI) = GetFieldName(vlLinkMainFields(intI), "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                                .LINK_PERSID(intI) = GetFieldName(vlLinkMainFields(intI), "RECID_PERSONEN,PersonID,ContactID")
                                intI += 1
                            End If


                            ' LEADMANAGEMENT
                            If Not GetFieldName(vlKommFields, "RECID_LEADMANAGEMENT").Length = 0 AndAlso _
                                Not GetTableName("LEADMANAGEMENT").Length = 0 AndAlso _
                                Not GetcRMLinkViewName("LeadmanagementView").Length = 0 Then
                                ' 1. Leadmanagement
                                strTable = GetTableName("LEADMANAGEMENT")
                                ' Lead management takes the slot after any support kind. Its main
                                ' table also supplies the ID list.
                                Fill_FieldList(strTable, vlLinkMainFields(intI))
                                Fill_FieldList(strTable, vlLinkIDFields(intI))

                                ' The key column in the activity table has only one possible name,
                                ' and the condition already checked it.
                                .KOMM_SID_Link(intI) = GetFieldName(vlKommFields, "RECID_LEADMANAGEMENT")


                                ' Only the main view is set for lead management. No sub view is
                                ' assigned.
                                If Not (.cRM_LocalPath.Trim & .cRM_NetPath.Trim).Length = 0 Then
                                    .cRM_LinkView(intI) = GetcRMLinkViewName("LeadmanagementView")
                                End If
                                ' The display names come from culture strings, so the tag letter
                                ' built next can change with the language.
                                .LINK_Name_Plural(intI) = GetCultureString("001182")
                                .LINK_Name_Singular(intI) = GetCultureString("001181")
                                ' The tag letter comes from the first character of the localized
                                ' plural name, so this pattern follows the display language.
                                .LINK_Pattern(intI) = "\[" & .LINK_Name_Plural(intI).Substring(0, 1).ToUpper & ":([^\[]+)\]"
                                ' Lead management is model 0, so no sub table is assigned.
                                .LINK_Model(intI) = 0
                                .LINK_Main_Table(intI) = strTable
                                .LINK_Main_ID(intI) = GetFieldName(vlLinkMainFields(intI), "SID_LEADMANAGEMENT")
                                .LINK_Identifier(intI) = GetFieldName(vlLinkMainFields(intI), "LEADNUMMER")
                                .LINK_Info1(intI) = GetFieldName(vlLinkMainFields(intI), "LEADNAME")
                                ' Info2 and Info3 are set in this block and nowhere else in the
                                ' method. Other link kinds keep whatever the reset left there.
                                .LINK_Info2(intI) = GetFieldName(vlLinkMainFields(intI), "LEADSTATUS")
                                .LINK_Info3(intI) = GetFieldName(vlLinkMainFields(intI), "LEADBESCHREIBUNG")
                                .LINK_FIRMID(intI) = GetFieldName(vlLinkMainFields(intI), "RECID_FIRMEN,RECID_FIRMA,RECID_ADRESSEN,RECID_ADRESSE,RECID_ORGANISATIONEN,RECID_ORGANISATION,RECID_INSTITUTIONEN,RECID_INSTITUTION,RECID_EINRICHTUNGEN,RECID_EINRICHTUNG,RECID_UNTERNEHMEN,CompanyID")
                                .LINK_PERSID(intI) = GetFieldName(vlLinkMainFields(intI), "RECID_PERSONEN,PersonID,ContactID")
                                ' With all five kinds found, intI ends at 6. Slots from intI to 10
                                ' keep no mapping, because their lists were cleared at the start.
                                intI += 1
                            End If
                        End If

                    End With

                    ' Clean up and display the Options form
                    objPropertyGrid = Nothing

                    ' Load general Options
                    Call Load_GeneralOptions()
                    ' The cursor goes back to normal only after the options have been reloaded, so
                    ' the wait cursor covers the reload as well.
                    Me.Cursor = Cursors.Default
                    ' The success message is shown even when some tables or fields were not found.
                    ' Those settings are simply left empty.
                    MyMsgBox(GetCultureString("000498"), MsgBoxStyle.Information + MsgBoxStyle.SystemModal, GetCultureString("000497"))
                End If
            Else
                ' Reached when the connection cannot be opened. The existing mapping is left
                ' unchanged.
                MyMsgBox(GetCultureString("000499"), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, GetCultureString("000497"))
            End If
        Else
            ' Reached when no database configuration exists. Nothing is changed.
            MyMsgBox(GetCultureString("000500"), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, GetCultureString("000497"))
        End If
    End Sub


End Class
