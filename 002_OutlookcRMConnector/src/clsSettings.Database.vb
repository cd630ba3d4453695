' Exposes the add-in's per-user settings as properties, each backed by a named value in a registry
' section such as "Database", "cRM" or "General" and read or written through GetRegistryValue and
' SetRegistryValue. Most getters return the stored string, or its Val-converted number, with an
' empty or "0" default, so an unconfigured entry yields "" or 0 rather than an error. A few
' getters derive their result instead. Server and database names fall back to, or are taken from,
' clscRM_Environment project information. The cRM user getters may prompt the user and write the
' answer back. SQL_WatchTables combines "FLDR_" folder subsections with the configured table
' names, so the table-name properties must be set before its keys are meaningful.
Partial Public Class clsSettings

    ' *******************************************************************************************************************
    ' 
    ' Klasse:    clsSettings
    ' 
    ' Funktion:  Zugriff auf die Einstellungendaten des Add-Ins
    '            NOTE: CODE ONLY ACCESSES HKEY_CURRENT_USER, NOT HKEY_LOCAL_MACHINE!
    '                  READING/WRITING FROM HKCU WORKS ON WINNT, WIN95 AND WIN98. 
    '                  IT IS ALSO THEORETICALLY PROTECTED TO BE SHARED ACROSS USERS
    '                  VIA WINDOWS PROFILES.
    ' *******************************************************************************************************************

#Region "COM-Interface Properties"

    ''' <summary>
    ''' Builds the set of table and item-kind pairs to watch from the folder subsections under
    ''' "User". The key is the table name and the kind concatenated without a separator. The value
    ''' joins the same two parts with "|". For example, Table_KOMMUNIKATION "KOMM" with an
    ''' Appointment folder gives key "KOMMAppointment" and value "KOMM|Appointment". Several folders
    ''' of the same type collapse into one entry, because each Add is guarded by ContainsKey.
    ''' </summary>
    ReadOnly Property SQL_WatchTables As System.Collections.Generic.Dictionary(Of String, String)
        Get
            Dim Result As System.Collections.Generic.Dictionary(Of String, String) = Nothing

            Try
                ' The dictionary is created before any registry access. A failure later in the
                ' loop therefore still returns the entries gathered so far, not Nothing.
                Result = New Dictionary(Of String, String)

                ' Die Shortcutnames der Outlookfolders, die in der Applikation überwacht werden sollen
                Dim RegistrySections As String() = Me.GetWinRegistrySubSections("User", "")

                ' A missing or empty subsection list returns an empty dictionary.
                If RegistrySections IsNot Nothing Then
                    If RegistrySections.Length > 0 Then
                        Dim EntityName As String
                        Dim FolderType As String

                        Dim TableName As String
                        Dim keyName As String

                        For I As Integer = 0 To RegistrySections.Length - 1
                            ' Only subsections whose names start with "FLDR_" describe folders;
                            ' every other subsection is skipped.
                            If RegistrySections(I).StartsWith("FLDR_") Then
                                ' The entity name is everything after the last "FLDR_", so
                                ' "FLDR_Calendar" gives "Calendar". FolderEntry uses this name to
                                ' read the folder's own values.
                                EntityName = RegistrySections(I).Substring(RegistrySections(I).LastIndexOf("FLDR_") + 5)
                                ' Val turns a missing or non-numeric IncludeFolder value into 0,
                                ' which excludes the folder. Any nonzero number, such as "1" or
                                ' "-1", includes it.
                                If Val(Me.FolderEntry(EntityName, "IncludeFolder")) <> 0 Then

                                    FolderType = Me.FolderEntry(EntityName, "FolderType")
                                    ' Folder types other than these three, including an empty
                                    ' FolderType, add nothing to the result.
                                    Select Case FolderType
                                        Case "Appointment"
                                            ' With an unset Table_KOMMUNIKATION, the key becomes
                                            ' just "Appointment" and the value "|Appointment".
                                            TableName = Me.Table_KOMMUNIKATION
                                            keyName = "Appointment"
                                            If Not Result.ContainsKey(TableName & keyName) Then
                                                Result.Add(TableName & keyName, TableName & "|" & keyName)
                                            End If
                                        Case "Task"
                                            ' Tasks go to the same communication table as
                                            ' appointments and are told apart only by the kind
                                            ' part of the key.
                                            TableName = Me.Table_KOMMUNIKATION
                                            keyName = "Task"
                                            If Not Result.ContainsKey(TableName & keyName) Then
                                                Result.Add(TableName & keyName, TableName & "|" & keyName)
                                            End If
                                        Case "Contact"
                                            ' A contact folder maps to two tables, persons and
                                            ' companies. One Contact folder therefore adds up to
                                            ' two entries that share the kind "Contact".
                                            TableName = Me.Table_PERSONEN
                                            keyName = "Contact"
                                            If Not Result.ContainsKey(TableName & keyName) Then
                                                Result.Add(TableName & keyName, TableName & "|" & keyName)
                                            End If
                                            TableName = Me.Table_FIRMEN
                                            keyName = "Contact"
                                            If Not Result.ContainsKey(TableName & keyName) Then
                                                Result.Add(TableName & keyName, TableName & "|" & keyName)
                                            End If
                                    End Select

                                End If
                            End If
                        Next I
                    End If
                End If

            Catch ex As Exception
                ' Errors are logged with the current managed thread id and swallowed. The caller
                ' receives whatever was added before the failure.
                modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            Return Result
        End Get
    End Property

    '--- Servername
    Property SQL_NetServer() As String
        Get
            ' The stored server name wins. An empty value falls back to the last SQL server
            ' reported by the cRM environment. That fallback is returned but never written back,
            ' so each read asks the environment again until a value is set.
            Dim Result As String = Me.GetRegistryValue("Database", "NetworkServer", "", False)

            ' Ersten lokalen Server ermitteln
            If Result.Length = 0 Then
                Dim objRM_Env = New clscRM_Environment
                Result = objRM_Env.LastSQLServer
            End If
            Return Result
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "NetworkServer", value, False)
        End Set
    End Property

    '--- Datenbankname
    Property SQL_NetDb() As String
        Get
            ' bResult records whether the network cRM project produced a non-empty database name.
            Dim sResult As String = String.Empty
            Dim bResult As Boolean = False

            ' Any failure while creating the environment or reading project information is
            ' swallowed. It is treated like an empty name, so the registry value is used instead.
            Try

                Dim objRM_Env = New clscRM_Environment

                ' cRM netzwerk-Projektpfad abklären
                If cRM_NetPath.Trim.Length > 0 Then
                    sResult = objRM_Env.ProjectQuickInfo(cRM_NetPath).DBName
                    bResult = sResult.Length > 0
                End If

                objRM_Env = Nothing
            Catch
            End Try

            ' The stored NetworkDb value is consulted only when the project gave no name. While
            ' the project path resolves to a name, values written by the setter are not returned.
            If bResult = False Then
                sResult = Me.GetRegistryValue("Database", "NetworkDb", "", False)
            End If
            Return sResult
        End Get

        Set(value As String)
            Me.SetRegistryValue("Database", "NetworkDb", value, False)
        End Set
    End Property
    '--- Anmeldung Autorisierungsmodus
    Friend Property SQL_NetAuthMode() As clsDb_SQL.SQL_AUTHORIZATIONTYPE
        Get
            ' The default is the numeric value of Integrated as text, so an unset entry yields
            ' Integrated. Val returns a Double that is implicitly converted to the enumeration. A
            ' non-numeric stored value gives the enumeration value 0.
            Return Val(Me.GetRegistryValue("Database", "NetworkAuthMode", Val(clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated).ToString, False))
        End Get
        Set(value As clsDb_SQL.SQL_AUTHORIZATIONTYPE)
            ' The mode is stored as the enumeration's number rather than its name, which lets the
            ' getter read it back with Val.
            Me.SetRegistryValue("Database", "NetworkAuthMode", Val(value).ToString, False)
        End Set
    End Property

    '--- Anmeldung Benutzer
    Property SQL_NetUser() As String
        Get
            Return Me.GetRegistryValue("Database", "NetworkUser", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "NetworkUser", value, False)
        End Set
    End Property

    '--- Anmeldung Passwort
    Property SQL_NetPW() As String
        Get
            ' Getter and setter both pass True as the last registry argument. Keep them paired
            ' when changing either side.
            Return Me.GetRegistryValue("Database", "NetworkPW", "", True)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "NetworkPW", value, True)
        End Set
    End Property

    '--- Servername
    Property SQL_LocalServer() As String
        Get
            ' Same fallback as SQL_NetServer: an empty LocalServer entry returns the environment's
            ' last SQL server without storing it.
            Dim Result As String = Me.GetRegistryValue("Database", "LocalServer", "", False)

            ' Ersten lokalen Server ermitteln
            If Result.Length = 0 Then
                Dim objRM_Env = New clscRM_Environment
                Result = objRM_Env.LastSQLServer
            End If
            Return Result
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "LocalServer", value, False)
        End Set
    End Property

    '--- Datenbankname
    Property SQL_LocalDb() As String
        Get
            ' A clscRM_Environment is created on every read, even when no local project path is
            ' set.
            Dim objRM_Env = New clscRM_Environment

            Dim bResult As Boolean = False
            ' Datenbanknamen ermitteln
            Dim sResult As String = String.Empty
            ' cRM lokal-Projektpfad abklären
            If cRM_LocalPath.Trim.Length > 0 Then
                sResult = objRM_Env.ProjectQuickInfo(cRM_LocalPath).DBName
                bResult = True
            End If

            If bResult = False Then
                sResult = Me.GetRegistryValue("Database", "LocalDb", "", False)
            End If
            Return sResult
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "LocalDb", value, False)
        End Set
    End Property
    '--- Anmeldung Autorisierungsmodus
    Friend Property SQL_LocalAuthMode() As clsDb_SQL.SQL_AUTHORIZATIONTYPE
        Get
            ' Defaults to Integrated like SQL_NetAuthMode, but uses its own LocalAuthMode key, so
            ' network and local connections can use different modes.
            Return Val(Me.GetRegistryValue("Database", "LocalAuthMode", Val(clsDb_SQL.SQL_AUTHORIZATIONTYPE.Integrated).ToString, False))
        End Get
        Set(value As clsDb_SQL.SQL_AUTHORIZATIONTYPE)
            Me.SetRegistryValue("Database", "LocalAuthMode", Val(value).ToString, False)
        End Set
    End Property

    '--- Anmeldung Benutzer
    Property SQL_LocalUser() As String
        Get
            ' Returns "" when no local SQL user is stored; no other source is tried.
            Return Me.GetRegistryValue("Database", "LocalUser", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "LocalUser", value, False)
        End Set
    End Property

    '--- Anmeldung Passwort
    Property SQL_LocalPW() As String
        Get
            Return Me.GetRegistryValue("Database", "LocalPW", "", True)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "LocalPW", value, True)
        End Set
    End Property

    ''' <summary>
    ''' Returns the ID of the network cRM project at cRM_NetPath, or "" when that path is blank.
    ''' Each read creates a new clscRM_Environment and queries the project again.
    ''' </summary>
    ReadOnly Property cRM_NetProjectID As String
        Get
            Dim Result As String = String.Empty

            ' Datenbanknamen ermitteln
            If cRM_NetPath.Trim.Length > 0 Then
                Dim objRM_Env = New clscRM_Environment
                Result = objRM_Env.ProjectQuickInfo(cRM_NetPath).ID
            End If

            Return Result
        End Get
    End Property


    '--- Netzwerk-cRM Pfad
    Property cRM_NetPath() As String
        Get
            ' Returns the raw stored path without trimming, unlike cRM_LocalPath. The getters in
            ' this class trim it themselves before testing for blank.
            Return Me.GetRegistryValue("cRM", "NetworkProject", "", False)

        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "NetworkProject", value, False)

        End Set
    End Property

    '--- Netzwerk-cRM User
    Property cRM_NetUser() As String
        Get
            ' A read can have side effects. When no network user is stored, the getter proposes
            ' one, asks the user to confirm it in a dialog, and writes the answer back.
            Dim Result As String = Me.GetRegistryValue("cRM", "NetworkUser", "", False)

            If Not (Result IsNot Nothing And Result.Length > 0) Then
                Dim objRM_Env As New clscRM_Environment

                ' The proposal is the environment's last user, or App_User when that is empty.
                Result = objRM_Env.LastUser()
                If Result.Length = 0 Then
                    Result = App_User
                End If

                Dim userInput As New frmInput
                Dim response As InputResponse
                ' Loops until a non-empty name exists. OK replaces the proposal with the trimmed
                ' input, while any other dialog result keeps the proposal. Cancelling therefore
                ' ends the loop when the proposal is non-empty and repeats the dialog when it is
                ' empty. OK with blank input always asks again, because it sets the name to "".
                Do
                    response = MyInputBox(getCultureString("000518"), getCultureString("000486"), Result, False)
                    If response.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        Result = response.InputValue.Trim
                    End If
                Loop Until Result.Length > 0
                userInput.Close()

                ' After the loop the name is stored, so later reads return it without prompting.
                If Result.Length > 0 Then
                    Me.SetRegistryValue("cRM", "NetworkUser", Result, False)
                End If
            End If

            Return Result
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "NetworkUser", value, False)
        End Set
    End Property

    '--- Netzwerk-cRM Passwort
    Property cRM_NetPW() As String
        Get
            ' Stored and read with the same True flag as the other password entries.
            Return Me.GetRegistryValue("cRM", "NetworkPW", "", True)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "NetworkPW", value, True)
        End Set
    End Property

    '--- Lokaler cRM Pfad
    Property cRM_LocalPath() As String
        Get
            ' Trimmed on read, so a stored path of only spaces reads as "". That disables the
            ' local project lookups in SQL_LocalDb and cRM_LocalProjectID.
            Return Trim(Me.GetRegistryValue("cRM", "LocalProject", "", False))
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "LocalProject", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Like cRM_NetProjectID, but for the local project path. Returns "" when that path is blank,
    ''' and otherwise creates a new environment on each read.
    ''' </summary>
    ReadOnly Property cRM_LocalProjectID As String
        Get
            Dim Result As String = String.Empty
            If cRM_LocalPath.Trim.Length > 0 Then
                Dim objRM_Env = New clscRM_Environment
                Result = objRM_Env.ProjectQuickInfo(cRM_LocalPath).ID
            End If
            Return Result
        End Get
    End Property

    '--- Lokaler cRM User
    Property cRM_LocalUser() As String
        Get
            ' Falls back in three steps: the stored LocalUser, then the stored NetworkUser, then a
            ' prompt seeded with the environment's last user or App_User.
            Dim Result As String = Me.GetRegistryValue("cRM", "LocalUser", "", False)

            If Not (Result IsNot Nothing And Result.Length > 0) Then
                Result = Me.GetRegistryValue("cRM", "NetworkUser", "", False)

                If Not (Result IsNot Nothing And Result.Length > 0) Then
                    Dim objRM_Env As New clscRM_Environment

                    Result = objRM_Env.LastUser()
                    If Result.Length = 0 Then
                        Result = App_User
                    End If

                    Dim userInput As New frmInput
                    Dim response As InputResponse
                    Do
                        ' Same confirmation loop as cRM_NetUser, with its own caption string. It
                        ' ends only once a non-empty name has been entered or kept.
                        response = MyInputBox(getCultureString("000519"), getCultureString("000486"), Result, False)
                        If response.DialogResult = System.Windows.Forms.DialogResult.OK Then
                            Result = response.InputValue.Trim
                        End If
                    Loop Until Result.Length > 0
                    userInput.Close()

                End If

                ' Whatever was found, including a name copied from NetworkUser, is saved as
                ' LocalUser. The network fallback is therefore used only once, and later changes
                ' to NetworkUser no longer reach the local user.
                If Result.Length > 0 Then
                    Me.SetRegistryValue("cRM", "LocalUser", Result, False)
                End If
            End If

            Return Result
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "LocalUser", value, False)
        End Set
    End Property

    '--- Lokaler cRM Passwort
    Property cRM_LocalPW() As String
        Get
            Return Me.GetRegistryValue("cRM", "LocalPW", "", True)

        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "LocalPW", value, True)
        End Set
    End Property

    '***************************
    ' Datenbankobjekt-Stati
    '***************************
    Property Db_ObjectState(Objectname As String) As Integer
        Set(value As Integer)
            ' Each database object gets its own value under the "Database\ObjectStates" subkey,
            ' named after the object. For example, Db_ObjectState("X") = 2 stores "2" under X.
            Me.SetRegistryValue("Database\ObjectStates", Objectname, value.ToString, False)
        End Set
        Get
            ' Unknown objects read the default "0", and surrounding spaces are trimmed.
            ' Non-numeric text becomes 0 through Val. A fractional value such as "2.6" is rounded
            ' to 3 by the implicit conversion to Integer.
            Return Val(Trim(Me.GetRegistryValue("Database\ObjectStates", Objectname, "0", False)))
        End Get
    End Property


    ' *************
    ' Mailbody optimieren
    '***************************
    Property MailBody_OptimizeRows As Boolean
        Get
            ' Stored as a number. Any nonzero value reads as True, and a missing or non-numeric
            ' entry reads as False.
            Return Val(Me.GetRegistryValue("General", "MailBody_OptimizeRows", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "MailBody_OptimizeRows", Val(value).ToString, False)
        End Set
    End Property

    ' Interne Mails runterladen?
    '***************************
    Property DumpInternalMails As Boolean
        Get
            ' Read the same way as MailBody_OptimizeRows, so it is False until a nonzero number is
            ' stored.
            Return Val(Me.GetRegistryValue("General", "DumpInternalMails", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "DumpInternalMails", Val(value).ToString, False)
        End Set
    End Property

    ' Mail-Dump Mode (None, create shortname, create longname)
    '***************************************
    Property DumpMode_Net() As Integer
        Get
            ' The mode is kept as a plain integer. A missing or non-numeric entry yields mode 0.
            Return Val(Me.GetRegistryValue("General", "DumpMode_Net", "0", False))
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("General", "DumpMode_Net", value.ToString, False)
        End Set
    End Property

    ' Verzeichnis für das Eingangsdumping von Mails (non-md)
    '***************************************
    Property DumpDir_Net() As String
        Get
            Return Trim(Me.GetRegistryValue("General", "DumpDir_Net", "", False))
        End Get
        Set(value As String)
            ' A lone "-" after trimming clears the directory. Any other value is stored trimmed,
            ' so " dump " is saved as "dump".
            If value.Trim = "-" Then value = ""
            Me.SetRegistryValue("General", "DumpDir_Net", value.Trim, False)
        End Set
    End Property


    ' Verzeichnis für das Inlinepicture von Mails (md)
    '***************************************
    Property PicDir_Net() As String
        Get
            ' Trimmed on read as well, so spaces stored by other writers do not reach callers.
            Return Trim(Me.GetRegistryValue("General", "PicDir_Net", "", False))
        End Get
        Set(value As String)
            ' Same "-" clearing rule as DumpDir_Net, stored under its own key for inline pictures.
            If value.Trim = "-" Then value = ""
            Me.SetRegistryValue("General", "PicDir_Net", value.Trim, False)
        End Set
    End Property

    ' Mail-Dump Mode (None, create shortname, create longname)
    '***************************************
    Property DumpMode_Local() As Integer
        Get
            ' Local counterpart of DumpMode_Net, kept under its own key so network and local
            ' projects can use different modes.
            Return Val(Me.GetRegistryValue("General", "DumpMode_Local", "0", False))
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("General", "DumpMode_Local", value.ToString, False)
        End Set
    End Property

    ' Verzeichnis für das Eingangsdumping von Mails (non-md)
    '***************************************
    Property DumpDir_Local() As String
        Get
            Return Trim(Me.GetRegistryValue("General", "DumpDir_Local", "", False))
        End Get
        Set(value As String)
            ' Same trimming and "-" rule as the network dump directory.
            If value.Trim = "-" Then value = ""
            Me.SetRegistryValue("General", "DumpDir_Local", value.Trim, False)
        End Set
    End Property

    ' Verzeichnis für das Inlinepicture von Mails (md)
    '***************************************
    Property PicDir_Local() As String
        Get
            Return Trim(Me.GetRegistryValue("General", "PicDir_Local", "", False))
        End Get
        Set(value As String)
            ' Same trimming and "-" rule as PicDir_Net, for the local project.
            If value.Trim = "-" Then value = ""
            Me.SetRegistryValue("General", "PicDir_Local", value.Trim, False)
        End Set
    End Property

    '--- CommView
    Property cRM_CommView() As String
        Get
            ' The view settings in this group are plain strings under "cRM", with "" as the unset
            ' value. Nothing here validates them.
            Return Me.GetRegistryValue("cRM", "CommView", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "CommView", value, False)
        End Set
    End Property

    '--- PersonView
    Property cRM_PersonView() As String
        Get
            Return Me.GetRegistryValue("cRM", "PersonView", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "PersonView", value, False)
        End Set
    End Property

    '--- CompanyView
    Property cRM_CompanyView() As String
        Get
            Return Me.GetRegistryValue("cRM", "CompanyView", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "CompanyView", value, False)
        End Set
    End Property

    '--- EmployeeView
    Property cRM_EmployeeView() As String
        Get
            Return Me.GetRegistryValue("cRM", "EmployeeView", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "EmployeeView", value, False)
        End Set
    End Property

    '--- DistributionView
    Property cRM_DistributionView() As String
        Get
            Return Me.GetRegistryValue("cRM", "DistributionView", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "DistributionView", value, False)
        End Set
    End Property

    '--- LinkView x
    Property cRM_LinkView(Index As Integer) As String
        Get
            ' Each index has its own entry, named by the prefix plus the index: Index 3 reads
            ' "LinkView3". Any Integer is accepted, including negative numbers.
            Return Me.GetRegistryValue("cRM", "LinkView" & Index.ToString, "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "LinkView" & Index.ToString, value, False)
        End Set
    End Property

    '--- LinkSubView x
    Property cRM_LinkSubView(Index As Integer) As String
        Get
            ' Keyed like cRM_LinkView but with the "LinkSubView" prefix, so the two indexed lists
            ' are stored independently.
            Return Me.GetRegistryValue("cRM", "LinkSubView" & Index.ToString, "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("cRM", "LinkSubView" & Index.ToString, value, False)
        End Set
    End Property

    '--- Land
    Property Table_LAND() As String
        Get
            ' From here on, the properties map tables and columns to configured names under
            ' "Database". Each returns "" until set, and callers receive that empty string rather
            ' than an error.
            Return Me.GetRegistryValue("Database", "Table_LAND", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_LAND", value, False)
        End Set
    End Property

    Property LAND_Lang() As String
        Get
            Return Me.GetRegistryValue("Database", "LAND_Lang", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "LAND_Lang", value, False)
        End Set
    End Property

    Property LAND_kurz() As String
        Get
            Return Me.GetRegistryValue("Database", "LAND_kurz", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "LAND_kurz", value, False)
        End Set
    End Property

    ' --- Mitarbeiterverwaltung
    ' --- Mitarbeiter
    Property Table_EMP() As String
        Get
            ' Employee table name. The EMP_ properties that follow hold the matching column names.
            Return Me.GetRegistryValue("Database", "Table_EMP", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_EMP", value, False)
        End Set
    End Property

    Property EMP_SID() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_SID", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_SID", value, False)
        End Set
    End Property

    Property EMP_UserName() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_UserName", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_UserName", value, False)
        End Set
    End Property

    Property EMP_Mail() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_Mail", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_Mail", value, False)
        End Set
    End Property

    Property EMP_Anrede() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_Anrede", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_Anrede", value, False)
        End Set
    End Property

    Property EMP_Titel() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_Titel", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_Titel", value, False)
        End Set
    End Property

    Property EMP_Vorname() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_Vorname", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_Vorname", value, False)
        End Set
    End Property

    Property EMP_Name() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_Name", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_Name", value, False)
        End Set
    End Property

    Property EMP_Funktion() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_Funktion", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_Funktion", value, False)
        End Set
    End Property

    Property EMP_Grad() As String
        Get
            Return Me.GetRegistryValue("Database", "EMP_Grad", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "EMP_Grad", value, False)
        End Set
    End Property

    ' --- Mailadressen
    Property MailAddressModel() As Integer
        Get
            ' Integer selector read with Val; an unset or non-numeric value gives 0.
            Return Val(Me.GetRegistryValue("Database", "MailAddressModel", "0", False))
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("Database", "MailAddressModel", value.ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Table and column names for mail addresses, all returned exactly as stored with "" when
    ''' unset.
    ''' </summary>
    Property Table_MAILADDRESSES() As String
        Get
            Return Me.GetRegistryValue("Database", "Table_MAILADDRESSES", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_MAILADDRESSES", value, False)
        End Set
    End Property

    Property MAILADDRESSES_SrcTable() As String
        Get
            Return Me.GetRegistryValue("Database", "MAILADDRESSES_SrcTable", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "MAILADDRESSES_SrcTable", value, False)
        End Set
    End Property

    Property MAILADDRESSES_SrcSID() As String
        Get
            Return Me.GetRegistryValue("Database", "MAILADDRESSES_SrcSID", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "MAILADDRESSES_SrcSID", value, False)
        End Set
    End Property

    Property MAILADDRESSES_Mail() As String
        Get
            Return Me.GetRegistryValue("Database", "MAILADDRESSES_Mail", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "MAILADDRESSES_Mail", value, False)
        End Set
    End Property

    ' --- Kategorien
    Property CategoryModel() As Integer
        Get
            ' Read like MailAddressModel, so it is 0 until a number is stored.
            Return Val(Me.GetRegistryValue("Database", "CategoryModel", "0", False))
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("Database", "CategoryModel", value.ToString, False)
        End Set
    End Property

    Property Table_Categories() As String
        Get
            Return Me.GetRegistryValue("Database", "Table_Categories", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_Categories", value, False)
        End Set
    End Property

    Property CategorySID() As String
        Get
            Return Me.GetRegistryValue("Database", "CategorySID", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategorySID", value, False)
        End Set
    End Property

    Property CategoryName() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryName", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryName", value, False)
        End Set
    End Property


    ''' <summary>
    ''' The Categorie_Is properties hold strings, not Booleans, and are returned exactly as stored.
    ''' </summary>
    Property Categorie_IsMail() As String
        Get
            Return Me.GetRegistryValue("Database", "Categorie_IsMail", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Categorie_IsMail", value, False)
        End Set
    End Property

    Property Categorie_IsAppt() As String
        Get
            Return Me.GetRegistryValue("Database", "Categorie_IsAppt", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Categorie_IsAppt", value, False)
        End Set
    End Property

    Property Categorie_IsTask() As String
        Get
            Return Me.GetRegistryValue("Database", "Categorie_IsTask", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Categorie_IsTask", value, False)
        End Set
    End Property

    Property Categorie_IsContact() As String
        Get
            Return Me.GetRegistryValue("Database", "Categorie_IsContact", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Categorie_IsContact", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Category assignment table. The CategoryAss properties that follow name its key,
    ''' record-reference and audit columns.
    ''' </summary>
    Property Table_CategoryAss() As String
        Get
            Return Me.GetRegistryValue("Database", "Table_CategoryAss", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_CategoryAss", value, False)
        End Set
    End Property

    Property CategoryAssSID() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssSID", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssSID", value, False)
        End Set
    End Property


    Property CategoryAssRECID_A() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssRECID_A", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssRECID_A", value, False)
        End Set
    End Property

    Property CategoryAssRECID_P() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssRECID_P", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssRECID_P", value, False)
        End Set
    End Property

    Property CategoryAssRECID_Cat() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssRECID_Cat", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssRECID_Cat", value, False)
        End Set
    End Property

    Property CategoryAssRECID_Comm() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssRECID_Comm", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssRECID_Comm", value, False)
        End Set
    End Property

    Property CategoryAssCreator() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssCreator", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssCreator", value, False)
        End Set
    End Property

    Property CategoryAssCreated() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssCreated", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssCreated", value, False)
        End Set
    End Property

    Property CategoryAssEditor() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssEditor", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssEditor", value, False)
        End Set
    End Property

    Property CategoryAssEdited() As String
        Get
            Return Me.GetRegistryValue("Database", "CategoryAssEdited", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "CategoryAssEdited", value, False)
        End Set
    End Property


    '--- Kommunikationsart
    Property Table_TYP() As String
        Get
            ' Communication type table. Each TypeID_ value has a _Disp partner under a separate
            ' key, so changing one does not update the other.
            Return Me.GetRegistryValue("Database", "Table_TYP", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_TYP", value, False)
        End Set
    End Property

    Property Type_ID() As String
        Get
            Return Me.GetRegistryValue("Database", "Type_ID", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Type_ID", value, False)
        End Set
    End Property

    Property Type_Name() As String
        Get
            Return Me.GetRegistryValue("Database", "Type_Name", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Type_Name", value, False)
        End Set
    End Property

    Property TypeID_Mail() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Mail", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Mail", value, False)
        End Set
    End Property

    Property TypeID_Mail_Disp() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Mail_Disp", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Mail_Disp", value, False)
        End Set
    End Property

    Property TypeID_Appt() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Appt", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Appt", value, False)
        End Set
    End Property

    Property TypeID_Appt_Disp() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Appt_Disp", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Appt_Disp", value, False)
        End Set
    End Property

    Property TypeID_Task() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Task", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Task", value, False)
        End Set
    End Property

    Property TypeID_Task_Disp() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Task_Disp", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Task_Disp", value, False)
        End Set
    End Property

    Property TypeID_Contact() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Contact", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Contact", value, False)
        End Set
    End Property

    Property TypeID_Contact_Disp() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_Contact_Disp", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_Contact_Disp", value, False)
        End Set
    End Property


    '--- Kommunikationsrichtung
    Property Table_DIRECTION() As String
        Get
            ' Direction table. It follows the same pattern of ID and _Disp pairs as the type
            ' table.
            Return Me.GetRegistryValue("Database", "Table_DIRECTION", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_DIRECTION", value, False)
        End Set
    End Property

    Property DIR_ID() As String
        Get
            Return Me.GetRegistryValue("Database", "DIR_ID", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "DIR_ID", value, False)
        End Set
    End Property

    Property DIR_Name() As String
        Get
            Return Me.GetRegistryValue("Database", "DIR_Name", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "DIR_Name", value, False)
        End Set
    End Property

    Property TypeID_DirOutBound() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_DirOutBound", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_DirOutBound", value, False)
        End Set
    End Property

    Property TypeID_DirOutBound_Disp() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_DirOutBound_Disp", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_DirOutBound_Disp", value, False)
        End Set
    End Property

    Property TypeID_DirInBound() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_DirInBound", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_DirInBound", value, False)
        End Set
    End Property

    Property TypeID_DirInBound_Disp() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_DirInBound_Disp", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_DirInBound_Disp", value, False)
        End Set
    End Property

    Property TypeID_DirInternal() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_DirInternal", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_DirInternal", value, False)
        End Set
    End Property

    Property TypeID_DirInternal_Disp() As String
        Get
            Return Me.GetRegistryValue("Database", "TypeID_DirInternal_Disp", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "TypeID_DirInternal_Disp", value, False)
        End Set
    End Property

    '--- Priorität
    Property Table_PRIO() As String
        Get
            ' Priority table. Its low, normal and high values are plain strings, returned as
            ' stored.
            Return Me.GetRegistryValue("Database", "Table_PRIO", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_PRIO", value, False)
        End Set
    End Property

    Property Prio_Name() As String
        Get
            Return Me.GetRegistryValue("Database", "Prio_Name", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Prio_Name", value, False)
        End Set
    End Property

    Property Prio_Low() As String
        Get
            Return Me.GetRegistryValue("Database", "Prio_Low", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Prio_Low", value, False)
        End Set
    End Property

    Property Prio_Normal() As String
        Get
            Return Me.GetRegistryValue("Database", "Prio_Normal", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Prio_Normal", value, False)
        End Set
    End Property

    Property Prio_High() As String
        Get
            Return Me.GetRegistryValue("Database", "Prio_High", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Prio_High", value, False)
        End Set
    End Property

    '--- Status
    Property Table_STATUS() As String
        Get
            ' Status table. Each task state has its own string entry, and each is "" when unset.
            Return Me.GetRegistryValue("Database", "Table_STATUS", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_STATUS", value, False)
        End Set
    End Property

    Property Status_Name() As String
        Get
            Return Me.GetRegistryValue("Database", "Status_Name", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Status_Name", value, False)
        End Set
    End Property

    Property State_NotStarted() As String
        Get
            Return Me.GetRegistryValue("Database", "State_NotStarted", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "State_NotStarted", value, False)
        End Set
    End Property

    Property State_InProgress() As String
        Get
            Return Me.GetRegistryValue("Database", "State_InProgress", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "State_InProgress", value, False)
        End Set
    End Property

    Property State_Complete() As String
        Get
            Return Me.GetRegistryValue("Database", "State_Complete", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "State_Complete", value, False)
        End Set
    End Property

    Property State_Waiting() As String
        Get
            Return Me.GetRegistryValue("Database", "State_Waiting", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "State_Waiting", value, False)
        End Set
    End Property

    Property State_Deferred() As String
        Get
            Return Me.GetRegistryValue("Database", "State_Deferred", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "State_Deferred", value, False)
        End Set
    End Property

    ' --- Personen
    Property Table_PERSONEN() As String
        Get
            ' SQL_WatchTables also reads this for Contact folders. While it is empty, the contact
            ' entry's key is just "Contact".
            Return Me.GetRegistryValue("Database", "Table_PERSONEN", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "Table_PERSONEN", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Person column names follow. Each is an independent string entry with no fallback.
    ''' </summary>
    Property PERS_SID() As String
        Get
            Return Me.GetRegistryValue("Database", "PERS_SID", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "PERS_SID", value, False)
        End Set
    End Property

    Property PERS_Kennung() As String
        Get
            Return Me.GetRegistryValue("Database", "PERS_Kennung", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "PERS_Kennung", value, False)
        End Set
    End Property

    Property PERS_LOESCH_CHECK() As String
        Get
            Return Me.GetRegistryValue("Database", "PERS_LOESCH_CHECK", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "PERS_LOESCH_CHECK", value, False)
        End Set
    End Property

    Property PERS_Anrede() As String
        Get
            Return Me.GetRegistryValue("Database", "PERS_Anrede", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "PERS_Anrede", value, False)
        End Set
    End Property

    Property PERS_Titel() As String
        Get
            Return Me.GetRegistryValue("Database", "PERS_Titel", "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("Database", "PERS_Titel", value, False)
        End Set
    End Property

#End Region

End Class
