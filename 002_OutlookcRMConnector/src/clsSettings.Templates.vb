' Converts older per-link registry settings into the indexed LinkXxx_N layout, and shares a
' settings template file between users through the network project folder. SaveSettings gathers
' filtered registry values with GetAllSettings, adds a 30-character header (settings level,
' template version, author) and writes the result encrypted to the path from GetTemplatePath.
' RestoreSettings and CheckTemplateSettings read that file back through GetTemplateSettings and
' pass its body to PutAllSettings. PutAllSettings clears the Master and Template areas and two
' User sections before importing, then writes back the local and network connection values it
' copied first. The registry-stored AllowedModes decides whether a template path exists at all,
' and ValueBuffer is emptied on import and rebuilt on mode changes.
Partial Public Class clsSettings

    '------------------------------------[Reverse CustomSettings to new version]
    Private Sub ConvertMailLink(ByRef DebugMessage As String, _
                                ByVal SourceName As String, ByVal SectionName As String, _
                                ByVal LinkName As String _
                                )
        ' The Select Case below fills these locals for one link type, and they then drive every
        ' move from an old key to a new key. LinkIndex ("1" to "4") becomes the suffix of each new
        ' key, so Events writes LinkUsed_2, LinkMode_2 and so on.
        Dim LinkIndex As String = String.Empty
        Dim LinkTitleS As String = String.Empty
        Dim LinkTitleP As String = String.Empty

        Dim LinkTblTitle As String = String.Empty
        Dim LinkTblLabels As String = String.Empty
        Dim LinkTblNameMain As String = String.Empty
        Dim AddSlot As String = String.Empty
        Dim TblNameSub As String = String.Empty
        Dim LnkWithSubTable As Boolean = False

        DebugMessage &= "    - converting " & LinkName & " settings..." & vbLf

        ' The old "IsNullOrNothing" key wins, and the "Assign" key is read only when the first one
        ' yields an empty string. If both are empty, nothing is converted and only the debug note
        ' is appended, so that user gets no LinkXxx_N keys for this link.
        Dim tmpValue As String = GetWinRegistryValue(SourceName, SectionName, "IsNullOrNothing" & LinkName)
        If tmpValue.Length = 0 Then
            tmpValue = GetWinRegistryValue(SourceName, SectionName, "Assign" & LinkName)
        End If
        If tmpValue.Length > 0 Then
            Select Case LinkName
                Case "Campaigns"
                    LinkIndex = "1"
                    LinkTitleS = "Kampagne"
                    LinkTitleP = "Kampagnen"

                    LinkTblTitle = "KAMP"
                    LinkTblLabels = "KAMPAGNEN"
                    AddSlot = "CampaignMode"
                    LinkTblNameMain = "TableCamp"
                    LnkWithSubTable = True
                    TblNameSub = "TableZCamp"

                Case "Events"
                    LinkIndex = "2"
                    LinkTitleS = "Veranstaltung"
                    LinkTitleP = "Veranstaltungen"

                    LinkTblTitle = "EVNT"
                    LinkTblLabels = "VERANSTALTUNGEN"
                    AddSlot = "EventMode"
                    LinkTblNameMain = "TableEvnt"
                    LnkWithSubTable = True
                    TblNameSub = "TableZEvnt"

                Case "Projects"
                    LinkIndex = "3"
                    LinkTitleS = "Projekt"
                    LinkTitleP = "Projekte"

                    LinkTblTitle = "PROJ"
                    LinkTblLabels = "PROJEKTE"
                    AddSlot = "ProjectMode"
                    LinkTblNameMain = "TableProj"
                    LnkWithSubTable = False
                    TblNameSub = ""

                Case "Support"
                    LinkIndex = "4"
                    LinkTitleS = "Supportfall"
                    LinkTitleP = "Supportfälle"

                    LinkTblTitle = "SUPP"
                    LinkTblLabels = "SUPPORT"
                    AddSlot = "SupportMode"
                    LinkTblNameMain = "TableSupp"
                    LnkWithSubTable = False
                    TblNameSub = ""

            End Select

            ' SetWinRegistryValue takes section, key, value, source, while Get and Del take
            ' source, section, key. Both old switch keys are deleted after copying, so a later run
            ' finds neither and skips this link.
            SetWinRegistryValue(SectionName, "LinkUsed_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, "IsNullOrNothing" & LinkName)
            DelWinRegistryKey(SourceName, SectionName, "Assign" & LinkName)

            ' Every block below follows the same order of read, write under the new indexed name,
            ' then delete the old key. Values are copied as read, without checks.
            tmpValue = GetWinRegistryValue(SourceName, SectionName, AddSlot)
            SetWinRegistryValue(SectionName, "LinkMode_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, AddSlot)

            ' The old subject variable is turned into a regular expression by ConvertLinkPattern
            ' before it is stored. Val("2") gives 2 for its Index parameter.
            tmpValue = ConvertLinkPattern(GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_SUBJECTVAR"), Val(LinkIndex))
            SetWinRegistryValue(SectionName, "LinkPattern_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_SUBJECTVAR")

            'Main Table
            tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblNameMain)
            SetWinRegistryValue(SectionName, "LinkTblMain_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, LinkTblNameMain)
            'Mail-ID
            tmpValue = GetWinRegistryValue(SourceName, SectionName, "RECID_" & LinkTblLabels)
            SetWinRegistryValue(SectionName, "LinkFldMail_RECID_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, "RECID_" & LinkTblLabels)
            'Object-SID
            tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_SID_" & LinkTblLabels)
            SetWinRegistryValue(SectionName, "LinkFldMain_SID_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_SID_" & LinkTblLabels)
            'Object-Name
            If LinkIndex = "4" Then
                tmpValue = GetWinRegistryValue(SourceName, SectionName, "SUPP_NUMBER")
                SetWinRegistryValue(SectionName, "LinkFldMain_Name_" & LinkIndex, tmpValue, SourceName)
                DelWinRegistryKey(SourceName, SectionName, "SUPP_NUMBER")
            Else
                tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_NAME")
                SetWinRegistryValue(SectionName, "LinkFldMain_Name_" & LinkIndex, tmpValue, SourceName)
                DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_NAME")
            End If
            'Extra-Info
            tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_SUBST1")
            SetWinRegistryValue(SectionName, "LinkFldMain_Info_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_SUBST1")
            'Company SID Slot
            tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_RECID_ADRESSEN")
            SetWinRegistryValue(SectionName, "LinkFld_OrgSID_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_RECID_ADRESSEN")
            'Person SID Slot
            tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_RECID_PERSONEN")
            SetWinRegistryValue(SectionName, "LinkFld_PersSID_" & LinkIndex, tmpValue, SourceName)
            DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_RECID_PERSONEN")
            ' Only Campaigns and Events set LnkWithSubTable. For Projects and Support the three
            ' sub-table keys are neither read nor written, and LinkWithSubTable_N is stored as
            ' "0".
            If LnkWithSubTable Then
                'SubTable
                tmpValue = GetWinRegistryValue(SourceName, SectionName, TblNameSub)
                SetWinRegistryValue(SectionName, "LinkTblSub_" & LinkIndex, tmpValue, SourceName)
                DelWinRegistryKey(SourceName, SectionName, TblNameSub)
                'Subnote-ID
                tmpValue = GetWinRegistryValue(SourceName, SectionName, "RECID_Z" & LinkTblLabels)
                SetWinRegistryValue(SectionName, "LinkFldMail_zRECID_" & LinkIndex, tmpValue, SourceName)
                DelWinRegistryKey(SourceName, SectionName, "RECID_Z" & LinkTblLabels)
                'Subnote-SID
                tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_SID_Z" & LinkTblLabels)
                SetWinRegistryValue(SectionName, "LinkFldSub_SID_" & LinkIndex, tmpValue, SourceName)
                DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_SID_Z" & LinkTblLabels)
                'Subnote-ObjectID
                tmpValue = GetWinRegistryValue(SourceName, SectionName, LinkTblTitle & "_RECID_" & LinkTblLabels)
                SetWinRegistryValue(SectionName, "LinkFldSub_MainSID_" & LinkIndex, tmpValue, SourceName)
                DelWinRegistryKey(SourceName, SectionName, LinkTblTitle & "_RECID_" & LinkTblLabels)
            End If

            'Names
            SetWinRegistryValue(SectionName, "LinkName_s_" & LinkIndex, LinkTitleS, SourceName)
            SetWinRegistryValue(SectionName, "LinkName_p_" & LinkIndex, LinkTitleP, SourceName)

            'With-Sub_Table
            SetWinRegistryValue(SectionName, "LinkWithSubTable_" & LinkIndex, IIf(LnkWithSubTable, "1", "0"), SourceName)

        Else
            DebugMessage &= "    - " & LinkName & " settings not found/defined for current user..." & vbLf

        End If


    End Sub

    ''' <summary>
    ''' Builds a regular expression that captures the object name from a mail subject, based on the
    ''' old subject pattern for link Index 1 to 4.
    ''' </summary>
    Private Function ConvertLinkPattern( _
                                        ByVal OldPattern As String, _
                                        ByVal Index As Integer _
                                        ) As String
        Dim OldString As String = String.Empty
        Dim OldName As String = String.Empty
        Dim NewString As String = String.Empty
        Dim tmpIndex As Integer

        ' Index picks the tag letter and the placeholder text. An Index outside 1 to 4 leaves both
        ' empty, so IndexOf("") returns 0 and the fallback gives "\[:([^\[]+)\]".
        Select Case Index
            Case 1
                OldString = "K"
                OldName = "<Kampagnenname>"
            Case 2
                OldString = "V"
                OldName = "<Veranstname>"
            Case 3
                OldString = "P"
                OldName = "<Projektname>"
            Case 4
                OldString = "S"
                OldName = "<SupportNr>"
        End Select

        tmpIndex = OldPattern.IndexOf(OldName)
        ' The text around the placeholder is copied character by character, and any character from
        ' the listed set gets a backslash so it matches literally. For example, "Re: <Projektname>
        ' (x)" with Index 3 gives "Re: ([^\[]+) \(x\)".
        If tmpIndex > 0 Then
            Dim Before As String = OldPattern.Substring(0, tmpIndex)
            Dim After As String = OldPattern.Substring(tmpIndex + OldName.Length)

            For tmpIndex = 0 To Before.Length - 1
                If "[](){}|?+-*^$\.".IndexOf(Before.Substring(tmpIndex, 1)) >= 0 Then
                    NewString &= "\" & Before.Substring(tmpIndex, 1)
                Else
                    NewString &= Before.Substring(tmpIndex, 1)
                End If
            Next
            ' The placeholder becomes a capture group that matches one or more characters other
            ' than "[".
            NewString &= "([^\[]+)"
            For tmpIndex = 0 To After.Length - 1
                If "[](){}|?+-*^$\.".IndexOf(After.Substring(tmpIndex, 1)) >= 0 Then
                    NewString &= "\" & After.Substring(tmpIndex, 1)
                Else
                    NewString &= After.Substring(tmpIndex, 1)
                End If
            Next

        Else
            ' With no usable placeholder, the pattern expects a bracket tag. Index 3 gives
            ' "\[P:([^\[]+)\]", which captures "abc" from "[P:abc]".
            NewString = "\[" & OldString & ":([^\[]+)\]"

        End If

        Return NewString

    End Function


    '------------------------------------[Settings Template Manangement]

    Private Function GetTemplateSettings() As String
        ' Returns the decrypted template text. It returns an empty string when there is no
        ' template path or the file is missing or empty. It uses the same key that SaveSettings
        ' encrypts with.
        Dim tmpData As String = String.Empty
        Dim tmpPath As String = GetTemplatePath()

        If tmpPath.Length > 0 AndAlso My.Computer.FileSystem.FileExists(tmpPath) Then
            tmpData = My.Computer.FileSystem.ReadAllText(tmpPath, System.Text.Encoding.UTF8)
            If tmpData.Length > 0 Then
                tmpData = objCrypting.Decrypt_128Bit(tmpData, Crypting_GetINIKey)
            End If

        End If

        Return tmpData

    End Function

    ''' <summary>
    ''' Reads the template version from characters 5 to 9 of the decrypted header, so
    ''' "0000300008..." yields 8. With no file the result is 0, so the first save writes version 1.
    ''' </summary>
    Private Function GetTemplateSettingsVersion() As Integer
        Dim intResult As Integer = 0

        Dim tmpData As String = String.Empty
        Dim tmpPath As String = GetTemplatePath()

        If tmpPath.Length > 0 AndAlso My.Computer.FileSystem.FileExists(tmpPath) Then
            tmpData = My.Computer.FileSystem.ReadAllText(tmpPath, System.Text.Encoding.UTF8)
            If tmpData.Length > 0 Then
                tmpData = objCrypting.Decrypt_128Bit(tmpData, Crypting_GetINIKey)
                intResult = Val(tmpData.Substring(5, 5))
            End If

        End If

        Return intResult
    End Function

    ''' <summary>
    ''' Restores only when the file's settings level is not newer than SettingsVersion and its
    ''' template number exceeds intTemplateSettingsVersion. For example, header "0000300008" with
    ''' SettingsVersion 3 and intTemplateSettingsVersion 7 calls RestoreSettings.
    ''' </summary>
    Public Sub CheckTemplateSettings()
        Dim tmpData As String = GetTemplateSettings()
        If tmpData.Length > 0 Then
            Dim intCodeVersion As Integer = Val(tmpData.Substring(0, 5))
            Dim intFileVersion As Integer = Val(tmpData.Substring(5, 5))

            If intCodeVersion <= SettingsVersion AndAlso intFileVersion > intTemplateSettingsVersion Then
                RestoreSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the filtered registry settings to the shared template and returns True on success.
    ''' Without a template path, nothing is written and the result is False.
    ''' </summary>
    Public Function SaveSettings() As Boolean
        Dim blnResult As Boolean = False

        Dim tmpPath As String = GetTemplatePath()
        If tmpPath.Length > 0 Then
            Try
                Dim strData As String = GetAllSettings(tmpPath)
                If strData.Length > 0 Then
                    ' The next number is taken from the file as it now stands plus one, so each
                    ' save raises the shared version by one no matter who saved last.
                    Dim intNewVersion As Integer = GetTemplateSettingsVersion() + 1
                    ' The header is 30 characters long. It holds the settings level and the new
                    ' version as five digits each, then the net user padded with spaces and cut to
                    ' 20 characters. For example, level 3, version 8 and user "abc" give "00003",
                    ' "00008", then "abc" plus 17 spaces, followed by the setting lines.
                    strData = SettingsVersion.ToString("00000") & intNewVersion.ToString("00000") & (cRM_NetUser & StrDup(20, " ")).Substring(0, 20) & strData
                    ' False overwrites any existing file. The whole content, header included, is
                    ' encrypted.
                    My.Computer.FileSystem.WriteAllText(tmpPath, objCrypting.Encrypt_128Bit(strData, Crypting_GetINIKey), False, System.Text.Encoding.UTF8)

                    ' Records the version just written under General/TemplateVersion, the same key
                    ' RestoreSettings sets after an import.
                    SetRegistryValue("General", "TemplateVersion", intNewVersion.ToString, False)
                    blnResult = True

                Else
                    objLogger.Write("No settings available or failed to load from registry", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_UNEXPECTED, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId)

                End If

            Catch ex As Exception
                ' Any exception while collecting, encrypting or writing is logged, and the method
                ' then returns False.
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId)

            End Try

        End If

        Return blnResult
    End Function

    Public Function RestoreSettings() As Boolean
        Dim blnResult As Boolean = False
        Dim strData As String = GetTemplateSettings()

        If strData.Length > 0 Then
            ' The header is split at the fixed offsets SaveSettings writes: settings level at 0-4,
            ' template version at 5-9, author at 10-29, and the body from 30 on.
            Dim intSettingsLevel As Integer = Val(strData.Substring(0, 5))
            Dim intTemplateVersion As Integer = Val(strData.Substring(5, 5))
            Dim strAuthor = strData.Substring(10, 20)

            ' A template from a newer settings level is not applied but still returns True, and
            ' TemplateVersion stays unchanged.
            If intSettingsLevel <= SettingsVersion Then
                blnResult = PutAllSettings(strData.Substring(30), strAuthor)
                If blnResult Then
                    ' Only a fully successful import records the template version locally.
                    SetRegistryValue("General", "TemplateVersion", intTemplateVersion.ToString, False)

                Else
                    objLogger.Write("Failed to restore one or more one template options to local registry", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId)

                End If

            Else
                blnResult = True

            End If
        Else
            objLogger.Write("Template file didn't contain any option.", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_WARNING, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId)

        End If

        Return blnResult
    End Function

    ''' <summary>
    ''' The template is a file named OLC.tmpl in the folder of the network project file. An empty
    ''' string comes back when the connector is LocalOnly, no net path is set, no network is
    ''' reported or the project file does not exist.
    ''' </summary>
    Public Function GetTemplatePath() As String
        Dim strResult As String = String.Empty

        With My.Computer.FileSystem

            If Me.AllowedModes <> clsConnector.ConnectorModes.LocalOnly _
                AndAlso cRM_NetPath.Length > 0 _
                AndAlso System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() _
                AndAlso .FileExists(cRM_NetPath) Then

                strResult = .GetParentPath(cRM_NetPath)
            End If

        End With

        If strResult.Length > 0 Then
            strResult = AddSlash(strResult)
            strResult &= "OLC.tmpl"
        Else
            objLogger.Write("Net project path not found (either no net options are configured or LAN is currently not available)", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_WARNING, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId)

        End If

        Return strResult
    End Function

    ''' <summary>
    ''' When the save goes into the network project folder, the user is asked a question. Answering
    ''' No puts a Master/Admin/LockSettings=-1 line first, which is where PutAllSettings expects it.
    ''' </summary>
    Private Function GetAllSettings(ByVal SavePath As String) As String
        Dim strResult As String = String.Empty
        Dim aryData As String()

        If PathFromFilePath(SavePath) = PathFromFilePath(cRM_NetPath) Then
            If MyMsgBox(GetCultureString("000479"), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.SystemModal, GetCultureString("000480")) = DialogResult.No Then
                strResult &= "Master|Admin|LockSettings|-1" & vbNewLine
            End If
        End If

        ' User sections are listed, and Database\ObjectStates is added by growing the array one
        ' slot. With 5 sections, intCount is 5 and ReDim Preserve creates index 5 for it.
        aryData = GetWinRegistrySubSections("User", "")

        If Not aryData Is Nothing AndAlso aryData.Length > 0 Then
            Dim intCount As Integer = aryData.GetUpperBound(0) + 1
            ReDim Preserve aryData(intCount)
            aryData(intCount) = "Database\ObjectStates"

            For intSectionIndex = 0 To aryData.GetUpperBound(0)
                Dim strSection As String = aryData(intSectionIndex)

                ' Forms, MainToolbar and Splitter sections are never exported.
                If strSection <> "Forms" AndAlso strSection <> "MainToolbar" AndAlso strSection <> "Splitter" Then
#If DEBUG Then
                    Debug.Print("GetAllSettings: checking section " & strSection)
#End If
                    Dim aryKeys As String() = GetWinRegistrySubKeys("User", aryData(intSectionIndex))

                    If Not aryKeys Is Nothing AndAlso aryKeys.Length > 0 Then
                        Dim strSectionNAME As String
                        ' FLDR_ sections are exported under the name GetTemplateFolderName
                        ' returns, not under their registry name.
                        If aryData(intSectionIndex).StartsWith("FLDR_") Then
                            strSectionNAME = GetTemplateFolderName(aryData(intSectionIndex))
                        Else
                            strSectionNAME = aryData(intSectionIndex)
                        End If

                        For intKeyIndex = 0 To aryKeys.GetUpperBound(0)
#If DEBUG Then
                            Debug.Print("GetAllSettings: checking key " & aryKeys(intKeyIndex))
#End If
                            Select Case aryKeys(intKeyIndex)
                                ' Connection credentials, local paths, Office details and debug
                                ' options are left out of the template. Keys starting with
                                ' LastSearchField_, LastSearchMode_ or LastSortOptions_ are left
                                ' out too.
                                Case "NetworkUser", "NetworkPW", "LastCheck_Net", "LastMode", "LocalUser", "LocalPW", "LastCheck_Local", "LocalProject", _
                            "DumpDir_Local", "DumpMode_Local", "PicDir_Local", _
                            "LocalAuthMode", "LocalDb", "LocalServer", _
                            "OfficePath", "OfficeVersion", "OfficeBitness", _
                            "DebugLog_UpdateInterval", "DebugLog_AutoUpdate", "DebugLevel"
#If DEBUG Then
                                    Debug.Print("GetAllSettings: filtered " & aryData(intSectionIndex) & "/" & aryKeys(intKeyIndex))
#End If
                                Case Else
                                    If Not aryKeys(intKeyIndex).StartsWith("LastSearchField_") _
                                        AndAlso Not aryKeys(intKeyIndex).StartsWith("LastSearchMode_") _
                                        AndAlso Not aryKeys(intKeyIndex).StartsWith("LastSortOptions_") Then
                                        Dim strValue As String = GetRegistryValue(aryData(intSectionIndex), aryKeys(intKeyIndex), "", False)

                                        ' Empty or whitespace-only values are not exported.
                                        If strValue.Trim.Length > 0 Then
                                            Dim strTarget As String = "User"

                                            ' Sections whose exported name starts with TMPL_ go to
                                            ' the Template area, and all others go back to User.
                                            If strSectionNAME.StartsWith("TMPL_") Then
                                                strTarget = "Template"
                                            End If

                                            Select Case aryKeys(intKeyIndex)
                                                ' FolderPath is never exported as stored. The five
                                                ' known TMPL sections get a fixed folder name, and
                                                ' any other section exports an empty path.
                                                Case "FolderPath"
                                                    Select Case strSectionNAME
                                                        Case "TMPL_Calendar"
                                                            strValue = "Kalender"
                                                        Case "TMPL_Tasks"
                                                            strValue = "Aufgaben"
                                                        Case "TMPL_Contacts"
                                                            strValue = "Kontakte"
                                                        Case "TMPL_Inbox"
                                                            strValue = "Posteingang"
                                                        Case "TMPL_SentMail"
                                                            strValue = "Gesendete Objekte"
                                                        Case Else
                                                            strValue = ""
                                                    End Select

                                            End Select

                                            ' Each setting becomes one line of the form
                                            ' Target|Section|Key|Value. A value containing "|"
                                            ' splits into more than four parts, and PutAllSettings
                                            ' skips that line.
                                            strResult &= strTarget & "|" & strSectionNAME & "|" & aryKeys(intKeyIndex) & "|" & strValue & vbNewLine
#If DEBUG Then
                                        Else
                                            Debug.Print("GetAllSettings blank value: " & aryData(intSectionIndex) & "/" & aryKeys(intKeyIndex))
#End If
                                        End If

                                    End If
                            End Select
                        Next
                    End If
                End If
            Next
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Imports template lines into the registry and returns False if any write fails.
    ''' Machine-specific connection values survive the import.
    ''' </summary>
    Private Function PutAllSettings(ByVal Data As String, ByVal Author As String) As Boolean
        Dim blnResult As Boolean = False

        ' Local connection settings and network credentials are copied before anything is deleted,
        ' because the wipe and the imported lines can replace them. They are written back after
        ' the loop.
        Dim serverTmp As String = SQL_LocalServer
        Dim dbTmp As String = SQL_LocalDb
        Dim authTmp As Integer = SQL_LocalAuthMode
        Dim userTmp As String = SQL_LocalUser
        Dim pwTmp As String = SQL_LocalPW
        Dim cRMUserTmp As String = cRM_LocalUser
        Dim cRMPwTmp As String = cRM_LocalPW
        Dim cRMPathTmp As String = cRM_LocalPath
        Dim dumpDirTmp As String = DumpDir_Local
        Dim dumpModeTmp As Integer = DumpMode_Local
        Dim picDirTmp As String = PicDir_Local

        Dim userNetTmp As String = SQL_NetUser
        Dim pwNetTmp As String = SQL_NetPW
        Dim cRMUserNetTmp As String = cRM_NetUser
        Dim cRMPwNetTmp As String = cRM_NetPW


        'clear all master settings
        DelWinRegistrySourceArea("Master")
        ' The areas and sections are cleared before importing, so keys absent from the template do
        ' not survive.
        DelWinRegistrySourceArea("Template")
        'clear user settings
        DelWinRegistrySection("User", "cRM")
        DelWinRegistrySection("User", "Database")

        'check set the settings
        Dim aryLines As String() = Split(Data, vbNewLine, , CompareMethod.Binary)

        If Not aryLines Is Nothing AndAlso aryLines.Length > 0 Then

            blnResult = True
            For Each aryLine In aryLines
                Dim aryPart = Split(aryLine, "|", , CompareMethod.Binary)

                ' Lines with other than four parts, such as the empty one after the final
                ' vbNewLine, are skipped and do not affect the result. Only a failed
                ' SetWinRegistryValue makes the result False.
                If Not aryPart Is Nothing AndAlso aryPart.Length = 4 Then
                    ' The author is compared with cRM_NetUser padded and cut exactly as
                    ' SaveSettings wrote it into the header.
                    If aryPart(0) = "Master" AndAlso aryPart(1) = "Admin" AndAlso aryPart(2) = "LockSettings" AndAlso Author = (cRM_NetUser & StrDup(20, " ")).Substring(0, 20) Then
                        'NOTE: prevents overwriting the local rule when the template is modified by the same user
                        'the LockSettings=-1 option is required to be the 1st option of the list
                        SetWinRegistryValue(aryPart(1), aryPart(2), "0", aryPart(0))
                    ElseIf Not SetWinRegistryValue(aryPart(1), aryPart(2), aryPart(3), aryPart(0)) Then
                        blnResult = False
                    End If
                End If
            Next

        End If

        'restore local options
        SQL_LocalServer = serverTmp
        SQL_LocalDb = dbTmp
        SQL_LocalUser = userTmp
        SQL_LocalPW = pwTmp
        SQL_LocalAuthMode = authTmp
        cRM_LocalPath = cRMPathTmp
        cRM_LocalUser = cRMUserTmp
        cRM_LocalPW = cRMPwTmp
        DumpDir_Local = dumpDirTmp
        DumpMode_Local = dumpModeTmp
        PicDir_Local = picDirTmp

        'restore net options (if not empty only; otherwise do not overwrite any existing settings)
        SQL_NetUser = userNetTmp
        SQL_NetPW = pwNetTmp

        ' A net user that existed before the import is written back with its password. When there
        ' was none, the imported values stay.
        If cRMUserNetTmp.Length > 0 Then
            cRM_NetUser = cRMUserNetTmp
            cRM_NetPW = cRMPwNetTmp
        Else
            If AllowedModes = clsConnector.ConnectorModes.Both OrElse AllowedModes = clsConnector.ConnectorModes.NetworkOnly Then
                Dim strNetUser As String = cRM_NetUser
            End If
        End If

        If cRM_LocalUser.Length = 0 Then
            If AllowedModes = clsConnector.ConnectorModes.Both OrElse AllowedModes = clsConnector.ConnectorModes.LocalOnly Then
                Dim strLocalUser As String = cRM_LocalUser
            End If
        End If

        'restore folder settings (if not empty only; otherwise do not overwrite any existing settings)
        If Me.GetOLUserFolders.Count = 0 Then
            CreateUserFoldersFromTemplate(True)
        End If

        ' Buffered entries are dropped so that nothing cached before the import is reused.
        If Not ValueBuffer Is Nothing Then
            ValueBuffer.Clear()
        End If

        Return blnResult
    End Function

    ''' <summary>
    ''' Deletes every key in User/Database except the local and network connection keys listed
    ''' below. If the key array is Nothing, reading Length throws inside the Try, and that failure
    ''' is ignored.
    ''' </summary>
    Public Sub Reset_DataModel()
        Dim DbKeys As String() = GetWinRegistrySubKeys("User", "Database")

        Try
            If DbKeys.Length > 0 Then
                For KeyIndex = DbKeys.GetLowerBound(0) To DbKeys.GetUpperBound(0)
                    Select Case DbKeys(KeyIndex)
                        Case "LocalAuthMode", "LocalDb", "LocalPW", "LocalServer", "LocalUser", _
                                "NetworkAuthMode", "NetworkDb", "NetworkServer", "NetworkUser", "NetworkPW"
                            'data to overWrite the local settings
                        Case Else
                            DelWinRegistryKey("User", "Database", DbKeys(KeyIndex))
                    End Select
                Next
            End If

        Catch
            'ignore if this fails
        End Try

    End Sub

    ''' <summary>
    ''' Defaults to Both when General/AllowedModes is absent. The stored text is turned back into
    ''' the enum through Val.
    ''' </summary>
    Public Property AllowedModes As clsConnector.ConnectorModes
        Get
            Dim intDefault As Integer = Val(clsConnector.ConnectorModes.Both)
            Dim strResult As String = GetRegistryValue("General", "AllowedModes", intDefault.ToString, False)
            Return CType(Val(strResult), clsConnector.ConnectorModes)
        End Get
        Set(value As clsConnector.ConnectorModes)
            ' The setter writes the value and raises AllowedModesChanged only when it differs from
            ' the stored one, so setting the same mode twice fires no event.
            If AllowedModes <> value Then
                SetRegistryValue("General", "AllowedModes", CType(value, Integer).ToString, False)
                RaiseEvent AllowedModesChanged()
            End If
        End Set
    End Property

    Public Property Mode_AutoSwitch As Boolean
        Get
            ' Defaults to "-1", which reads as True, and any non-zero number reads as True. The
            ' setter stores True as "-1" and False as "0", since VB converts Booleans to -1 and 0.
            Return Val(GetRegistryValue("General", "Mode_AutoSwitch", "-1", False)) <> 0
        End Get
        Set(value As Boolean)
            SetRegistryValue("General", "Mode_AutoSwitch", CType(value, Integer).ToString, False)
        End Set
    End Property


    '------------------------------------[Mode Change Value Buffering Management]
    Public Sub CurrentModeChanged(NewMode As clsConnector.ConnectorMode)
        ' On every mode change, any existing buffer is emptied and released. A new empty
        ' Collection is created only for an active mode, so ValueBuffer is Nothing while the mode
        ' is InActive.
        If Not ValueBuffer Is Nothing Then
            ValueBuffer.Clear()
            ValueBuffer = Nothing
        End If

        If NewMode <> clsConnector.ConnectorMode.InActive Then
            ValueBuffer = New Collection
        End If

    End Sub

End Class
