Imports System.Collections.Generic
Imports Microsoft.Win32
Imports System.IO
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Threading
Imports UNI_Logger
Imports Outlook_cRMConnector.clsOutlookUtil
Imports Outlook_cRMConnector.clscRM_Environment

Partial Public Class clsSettings
    Implements IDisposable

#Region "Methods method group"

    ''' <summary>
    ''' copies all default setting from the master and template settings for new user (domain) management
    ''' </summary>
    ''' <param name="GetTemplateFolders"></param>
    ''' <remarks></remarks>
    Private Sub CreateUserFoldersFromTemplate(ByVal GetTemplateFolders As Boolean)
        '***
        '* copies all default setting from the master and template settings for new user management
        '***
        '---Log start of operation
        objLogger.Write("Copying template settings for new user...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
        ' Only the Template section is read here, so Master values are never copied by this
        ' method. When GetTemplateFolders is False, the default folders are still detected and
        ' each step is logged, but nothing is written.
        Dim objClient As New clscRM_Environment
        Dim objFolder As Outlook.MAPIFolder = Nothing
        '---First Outlook standard folder ID for template settings, second is default display name, third is folder path
        Dim aryFolders(2, 4) As String
        '---Read all necessary settings from standard registry path
        Dim aryEntries() As String
        '---All variable declarations for current operational loop
        Dim strFolderClass As String = String.Empty
        Dim strNewFolderName As String = String.Empty
        ' Any exception ends the whole method and is only logged, never rethrown. Folders handled
        ' before the failure keep the settings already copied, and the caller cannot tell that the
        ' run stopped early.
        Try
            '---Get a MAPI namespace object in order to detect folder IDs in Outlook's default mailbox (both Master and Template
            '   settings then offer a FolderID field, which stores individual folder IDs from within Outlook
            Dim objOutlookNameSpace As Outlook.NameSpace = objOLAddinModule.OutlookApp.GetNamespace("MAPI")
            If Not objOutlookNameSpace Is Nothing Then
                '---Log processing of folders
                objLogger.Write("Detecting Outlook default folders...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                '---For processing of master and template settings, first read the Outlook IDs of standard folders
                For i As Int32 = 0 To 4
                    '---Mail, calender, tasks and contacts have folder anchors
                    Select Case i
                        ' Column order in aryFolders is 0 inbox, 1 sent mail, 2 calendar, 3 tasks
                        ' and 4 contacts. The second loop reaches these columns through i - 1, so
                        ' the two loops must change together.
                        Case 0  '---Inbox
                            objFolder = objOutlookNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
                        Case 1  '---Mail
                            objFolder = objOutlookNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
                        Case 2  '---Calendar
                            objFolder = objOutlookNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
                        Case 3  '---Tasks
                            objFolder = objOutlookNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)
                        Case 4  '---Contact folder
                            objFolder = objOutlookNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
                    End Select
                    '---Convert folder entry ID and also store display name
                    If Not objFolder Is Nothing Then
                        ' The entry ID becomes the suffix of the user key name, so an ID "ABC"
                        ' gives the key "FLDR_ABC".
                        aryFolders(0, i) = objFolder.EntryID
                        '---Store display name and folder path
                        aryFolders(1, i) = objFolder.Name
                        aryFolders(2, i) = GetFolderPath(objFolder)
                        objFolder = Nothing
                    End If
                Next
                '---We finished with Outlook object
                objFolder = Nothing
                objOutlookNameSpace = Nothing
            End If
            '---Log process steps
            objLogger.Write("Checking folder settings...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            '---Cycle through folders
            For i As Int32 = 1 To 5
                Select Case i
                    Case 1  '---Inbox
                        objLogger.Write("Processing mail inbox...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                        ' An empty entry ID leaves the class and the key name blank, and the copy
                        ' step below is then skipped for this folder.
                        If aryFolders(0, 0).Length > 0 Then
                            strFolderClass = "TMPL_Inbox"
                            strNewFolderName = "FLDR_" & aryFolders(0, 0)
                        End If
                    Case 2  '---Mail
                        objLogger.Write("Processing mail outbox...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                        If aryFolders(0, 1).Length > 0 Then
                            strFolderClass = "TMPL_SentMail"
                            strNewFolderName = "FLDR_" & aryFolders(0, 1)
                        End If
                    Case 3  '---Calendar
                        objLogger.Write("Processing calendar folder...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                        If aryFolders(0, 2).Length > 0 Then
                            strFolderClass = "TMPL_Calendar"
                            strNewFolderName = "FLDR_" & aryFolders(0, 2)
                        End If
                    Case 4  '---Tasks
                        objLogger.Write("Processing task folder...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                        If aryFolders(0, 3).Length > 0 Then
                            strFolderClass = "TMPL_Tasks"
                            strNewFolderName = "FLDR_" & aryFolders(0, 3)
                        End If
                    Case 5  '---Contact folder
                        objLogger.Write("Processing contact folder...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                        If aryFolders(0, 4).Length > 0 Then
                            strFolderClass = "TMPL_Contacts"
                            strNewFolderName = "FLDR_" & aryFolders(0, 4)
                        End If
                End Select
                '---Next process the folder entries
                If GetTemplateFolders AndAlso strFolderClass.Length > 0 AndAlso strNewFolderName.Length > 0 Then
                    '---Log debug messages
                    objLogger.Write("Reading template settings for " & strFolderClass & "...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                    '---Detect all settings in template key (only this key will need to be copied to the new user)
                    aryEntries = GetWinRegistrySubKeys("Template", strFolderClass)
                    ' If the class has no template entries, nothing is written for this folder.
                    If Not aryEntries Is Nothing AndAlso aryEntries.Length > 0 Then
                        '---Log debug messages
                        objLogger.Write("Converting settings for " & strFolderClass & "...", Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                        '---We already detected new folder names and their entry IDs in Outlook, so just map them to new folder name
                        Dim strNewValue As String = String.Empty
                        For j As Int32 = 0 To aryEntries.GetUpperBound(0)
                            '---Read template value
                            strNewValue = GetWinRegistryValue("Template", strFolderClass, aryEntries(j))
                            '---We care about folder name and folder path
                            Select Case aryEntries(j).ToUpper
                                ' Names are compared in upper case, so "FolderName" and
                                ' "foldername" both get the user's own folder name or path instead
                                ' of the template value. Every other entry is copied unchanged.
                                Case "FOLDERNAME"
                                    ' This loop counts 1 to 5 but the folder columns run 0 to 4,
                                    ' hence i - 1. For example, i = 3 (calendar) reads column 2.
                                    strNewValue = aryFolders(1, i - 1)
                                Case "FOLDERPATH"
                                    strNewValue = aryFolders(2, i - 1)
                            End Select
                            '---Copy all default values to new key
                            SetRegistryValue(strNewFolderName, aryEntries(j), strNewValue, False)
                        Next j
                    End If
                End If
                '---Clean up
                aryEntries = Nothing
                '---Reset parameter for next folder class
                strFolderClass = ""
                ' This reset keeps a skipped folder skipped. Without it, a folder with an empty
                ' entry ID would reuse the class and key name of the previous folder.
                strNewFolderName = ""
            Next i
        Catch ex As Exception
            '---Log error message
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This function converts a database entry in master templates into a user setting
    ''' </summary>
    ''' <param name="KeyName_Old"></param>
    ''' <param name="KeyName_New"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertDbModelEntry_Pers(ByVal KeyName_old As String, ByVal KeyName_new As String) As Int32
        ' Moves one or more old per-folder keys from Master, Template and the user folder sections
        ' into a single Database value in the User section. The old keys are deleted on the way.
        Dim strSection As String = String.Empty
        Dim strKeyName As String = String.Empty

        Dim strTmpl_AccountId As String
        Dim strTmpl_FldrLinkAccountId As String
        Dim strUser_FldrLinkAccountId As String
        Dim strNewAccountId As String

        ' Set by any value conflict or failed write. Processing always continues, and the function
        ' returns 1 if the flag was set, otherwise 0.
        Dim blnError As Boolean = False
        '---Split value into individual keys to be removed
        Dim aryRemoveKeys() As String
        ' KeyName_old is a comma list with no trimming. "A,B" gives "A" and "B", while "A, B"
        ' gives "A" and " B".
        aryRemoveKeys = Split(KeyName_old, ",")
        '---Loop through keys and remove default values for all contact folders
        For Each strRegKey As String In aryRemoveKeys
            '---Reset conflict check variables
            strTmpl_AccountId = ""
            ' Reset for each old key, so conflicts are judged only among the values of that one
            ' key.
            strTmpl_FldrLinkAccountId = ""
            strUser_FldrLinkAccountId = ""
            '---We need to check specific value for any conflicts in key setting, cycle through master and template settings
            For i As Int32 = 1 To 2
                '---Get registry path to check
                Select Case i
                    Case 1  '---Master setting
                        strSection = "Master"
                    Case 2  '---Template setting
                        strSection = "Template"
                End Select
                '---Cycle through folder entries
                For j As Int32 = 1 To 3
                    '---Get specific folder class entry in current global area (starting with master or template)
                    Select Case j
                        Case 1
                            strKeyName = "TMPL_Contacts"
                        Case 2
                            strKeyName = "TMPL_Inbox"
                        Case 3
                            strKeyName = "TMPL_SentMail"
                    End Select
                    '---Check if setting for current folder exists
                    If RegistryKeyExists(strSection, strKeyName, strRegKey) Then
                        '---Read setting for current folder
                        Dim strFolderEntry As String = GetWinRegistryValue(strSection, strKeyName, strRegKey)
                        '---Check if value has been set (and if both settings match)
                        If strFolderEntry.Length > 0 Then
                            '---Check if we're reading the template or user level
                            Select Case i
                                ' Master pass: the first non-empty value across the folder classes
                                ' is kept. A later, different value sets the error flag and is
                                ' dropped.
                                Case 1
                                    '---Check if a previous value has been detected
                                    If strTmpl_AccountId.Length > 0 Then
                                        '---If both values are differnt, we have a conflict
                                        If strTmpl_AccountId <> strFolderEntry Then
                                            '---Set flag to raise erro warning
                                            blnError = True
                                            '---Exit processing
                                            GoTo NextFolderEntry
                                        End If
                                    End If
                                    '---Since we did store a previous value then store current one for next pass
                                    strTmpl_AccountId = strFolderEntry
                                    ' The jump still lands on the delete below, so a master key is
                                    ' removed whether its value was taken or rejected.
                                    GoTo NextFolderEntry
                                ' The template pass uses the same first-value-wins rule. It needs
                                ' no jump because the delete follows directly.
                                Case 2
                                    '---Check if a previous value has been detected
                                    If strTmpl_FldrLinkAccountId.Length > 0 Then
                                        '---If both values are differnt, we have a conflict
                                        If strTmpl_FldrLinkAccountId <> strFolderEntry Then
                                            '---Set flag to raise erro warning
                                            blnError = True
                                        Else
                                            '---Since we did store a previous value then store current one for next pass
                                            strTmpl_FldrLinkAccountId = strFolderEntry
                                        End If
                                    Else
                                        '---Since we did store a previous value then store current one for next pass
                                        strTmpl_FldrLinkAccountId = strFolderEntry
                                    End If
                            End Select
                        End If
                    End If
' Every visited key is deleted, including one whose value conflicted. The rejected value is not
' kept anywhere; only the error flag records it.
NextFolderEntry:
                    '---Remove key entry
                    DelWinRegistryKey(strSection, strKeyName, strRegKey)
                Next j
            Next i
            '---Now we need to compare the user bound values, since they may be different and, more importantly, different from any default values
            strSection = "User"
            '---We will compare variables from Outlook default folders with the ones tracked in registry, so get them from here
            Dim aryOlFolders As Dictionary(Of String, String) = GetOLUserFolders
            ' Only folders returned by GetOLUserFolders are checked and cleaned. FLDR_ sections of
            ' any other folder keep the old key.
            For Each objEntry As KeyValuePair(Of String, String) In aryOlFolders
                '---Get the name of each Outlook folder entry
                strKeyName = "FLDR_" & objEntry.Key
                '---Check if setting for current folder exists
                If RegistryKeyExists(strSection, strKeyName, strRegKey) Then
                    '---Read setting for current folder
                    Dim strFolderEntry As String = GetWinRegistryValue(strSection, strKeyName, strRegKey)
                    '---Check if value has been set (and if both settings match)
                    If strFolderEntry.Length > 0 Then
                        '---Check if a previous value has been detected
                        If strUser_FldrLinkAccountId.Length > 0 Then
                            '---If both values are differnt, we have a conflict
                            If strUser_FldrLinkAccountId <> strFolderEntry Then
                                '---Set flag to raise erro warning
                                blnError = True
                                '---Exit processing
                                GoTo NextEntry_user
                            End If
                        End If
                        '---Since we did store a previous value then store current one for next pass
                        strUser_FldrLinkAccountId = strFolderEntry
                    End If
                End If
' A conflicting user value is skipped but still deleted, just like the master and template keys
' above.
NextEntry_user:
                '---Remove key entry
                DelWinRegistryKey(strSection, strKeyName, strRegKey)
            Next
            '---If we stored values, we'll now calculate it to the correct new value
            If strTmpl_AccountId.Length > 0 Then
                ' Master beats User, and User beats Template. Master "7", User "9", Template "5"
                ' gives "7"; without master "9"; with only a template value "5". Every key in
                ' KeyName_old writes to the same KeyName_new, so for "A,B" a non-empty result from
                ' B overwrites the one from A.
                strNewAccountId = strTmpl_AccountId
            ElseIf strUser_FldrLinkAccountId.Length > 0 Then
                strNewAccountId = strUser_FldrLinkAccountId
            Else
                ' If all three stores are empty, the result stays empty and no value is written
                ' for this key.
                strNewAccountId = strTmpl_FldrLinkAccountId
            End If
            '---Next convert into new user value setting (which will only be placed if there are user bound values set to
            '   default setting in templates)
            If strNewAccountId.Length > 0 Then
                '---Set new value
                If Not SetWinRegistryValue("Database", KeyName_new, strNewAccountId, "User") Then blnError = True
            End If
        Next
        '---Done, report on (potential) error
        Return IIf(blnError, 1, 0)
    End Function

    ''' <summary>
    ''' This function converts a database entry in master templates into a user setting
    ''' </summary>
    ''' <param name="KeyName_Old"></param>
    ''' <param name="KeyName_New"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertDbModelEntry_Comp(ByVal KeyName_old As String, ByVal KeyName_new As String) As Int32
        ' Uses the same merge and delete rules as ConvertDbModelEntry_Pers, over master, template
        ' and user folder values of each key in KeyName_old.
        Dim strSection As String = String.Empty
        Dim strKeyName As String = String.Empty

        Dim strTmpl_AccountId As String
        Dim strTmpl_FldrLinkAccountId As String
        Dim strUser_FldrLinkAccountId As String
        Dim strNewAccountId As String

        Dim blnError As Boolean = False
        '---Split value into individual keys to be removed
        Dim aryRemoveKeys() As String
        ' Same comma list as in the personal variant: no trimming, one pass per name.
        aryRemoveKeys = Split(KeyName_old, ",")
        '---Loop through keys and remove default values for all contact folders
        For Each strRegKey As String In aryRemoveKeys
            '---Reset conflict check variables
            strTmpl_AccountId = ""
            strTmpl_FldrLinkAccountId = ""
            strUser_FldrLinkAccountId = ""
            '---We need to check specific value for any conflicts in key setting, cycle through master and template settings
            For i As Int32 = 1 To 2
                '---Get registry path to check
                Select Case i
                    Case 1  '---Master setting
                        strSection = "Master"
                    Case 2  '---Template setting
                        strSection = "Template"
                End Select
                '---Cycle through folder entries
                For j As Int32 = 1 To 8
                    '---Get specific folder class entry in current global area (starting with master or template)
                    Select Case j
                        Case 1
                            strKeyName = "TMPL_Contacts"
                        Case 2
                            strKeyName = "TMPL_Inbox"
                        Case 3
                            strKeyName = "TMPL_SentMail"
                    End Select
                    '---Check if setting for current folder exists
                    If RegistryKeyExists(strSection, strKeyName, strRegKey) Then
                        '---Read setting for current folder
                        Dim strFolderEntry As String = GetWinRegistryValue(strSection, strKeyName, strRegKey)
                        '---Check if value has been set (and if both settings match)
                        If strFolderEntry.Length > 0 Then
                            '---Check if we're reading the template or user level
                            Select Case i
                                ' The first non-empty master value is kept. A different later one
                                ' only sets the error flag.
                                Case 1
                                    '---Check if a previous value has been detected
                                    If strTmpl_AccountId.Length > 0 Then
                                        '---If both values are differnt, we have a conflict
                                        If strTmpl_AccountId <> strFolderEntry Then
                                            '---Set flag to raise erro warning
                                            blnError = True
                                            '---Exit processing
                                            GoTo NextFolderEntry
                                        End If
                                    End If
                                    '---Since we did store a previous value then store current one for next pass
                                    strTmpl_AccountId = strFolderEntry
                                    ' The jump still reaches the delete, so a rejected master
                                    ' value is removed as well.
                                    GoTo NextFolderEntry
                                Case 2
                                    '---Check if a previous value has been detected
                                    If strTmpl_FldrLinkAccountId.Length > 0 Then
                                        '---If both values are differnt, we have a conflict
                                        If strTmpl_FldrLinkAccountId <> strFolderEntry Then
                                            '---Set flag to raise erro warning
                                            blnError = True
                                        Else
                                            '---Since we did store a previous value then store current one for next pass
                                            strTmpl_FldrLinkAccountId = strFolderEntry
                                        End If
                                    Else
                                        '---Since we did store a previous value then store current one for next pass
                                        strTmpl_FldrLinkAccountId = strFolderEntry
                                    End If
                            End Select
                        End If
                    End If
' Deletes the key whatever happened above, including when it conflicted.
NextFolderEntry:
                    '---Remove key entry
                    DelWinRegistryKey(strSection, strKeyName, strRegKey)
                Next j
            Next i
            '---Now we need to compare the user bound values, since they may be different and, more importantly, different from any default values
            strSection = "User"
            '---We will compare variables from Outlook default folders with the ones tracked in registry, so get them from here
            Dim aryOlFolders As Dictionary(Of String, String) = GetOLUserFolders
            ' Only folders from GetOLUserFolders are cleaned here.
            For Each objEntry As KeyValuePair(Of String, String) In aryOlFolders
                '---Get the name of each Outlook folder entry
                strKeyName = "FLDR_" & objEntry.Key
                '---Check if setting for current folder exists
                If RegistryKeyExists(strSection, strKeyName, strRegKey) Then
                    '---Read setting for current folder
                    Dim strFolderEntry As String = GetWinRegistryValue(strSection, strKeyName, strRegKey)
                    '---Check if value has been set (and if both settings match)
                    If strFolderEntry.Length > 0 Then
                        '---Check if a previous value has been detected
                        If strUser_FldrLinkAccountId.Length > 0 Then
                            '---If both values are differnt, we have a conflict
                            If strUser_FldrLinkAccountId <> strFolderEntry Then
                                '---Set flag to raise erro warning
                                blnError = True
                                '---Exit processing
                                GoTo NextEntry_user
                            End If
                        End If
                        '---Since we did store a previous value then store current one for next pass
                        strUser_FldrLinkAccountId = strFolderEntry
                    End If
                End If
NextEntry_user:
                '---Remove key entry
                DelWinRegistryKey(strSection, strKeyName, strRegKey)
            Next
            '---If we stored values, we'll now calculate it to the correct new value
            If strTmpl_AccountId.Length > 0 Then
                ' The order Master, then User, then Template decides the stored value. All keys of
                ' the list write to the same KeyName_new, so a later non-empty result replaces an
                ' earlier one.
                strNewAccountId = strTmpl_AccountId
            ElseIf strUser_FldrLinkAccountId.Length > 0 Then
                strNewAccountId = strUser_FldrLinkAccountId
            Else
                strNewAccountId = strTmpl_FldrLinkAccountId
            End If
            '---Next convert into new user value setting (which will only be placed if there are user bound values set to
            '   default setting in templates)
            If strNewAccountId.Length > 0 Then
                '---Set new value
                If Not SetWinRegistryValue("Database", KeyName_new, strNewAccountId, "User") Then blnError = True
            End If
        Next
        '---Done, report on (potential) error
        Return IIf(blnError, 1, 0)
    End Function

    ''' <summary>
    ''' This function converts a database entry in master templates into a user setting
    ''' </summary>
    ''' <param name="KeyName_Old"></param>
    ''' <param name="KeyName_New"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertDbModelEntry_Comm(ByVal KeyName_old As String, ByVal KeyName_new As String) As Int32
        ' Uses the same merge and delete rules as ConvertDbModelEntry_Pers. The template classes
        ' read here do not include contacts.
        Dim strSection As String = String.Empty
        Dim strKeyName As String = String.Empty

        Dim strTmpl_AccountId As String
        Dim strTmpl_FldrLinkAccountId As String
        Dim strUser_FldrLinkAccountId As String
        Dim strNewAccountId As String

        Dim blnError As Boolean = False
        '---Split value into individual keys to be removed
        Dim aryRemoveKeys() As String
        ' Comma list without trimming. Each name is merged and written on its own.
        aryRemoveKeys = Split(KeyName_old, ",")
        '---Loop through keys and remove default values for all communication folders
        For Each strRegKey As String In aryRemoveKeys
            '---Reset conflict check variables
            strTmpl_AccountId = ""
            strTmpl_FldrLinkAccountId = ""
            strUser_FldrLinkAccountId = ""
            '---We need to check specific value for any conflicts in key setting, cycle through master and template settings
            For i As Int32 = 1 To 2
                '---Get registry path to check
                Select Case i
                    Case 1  '---Master setting
                        strSection = "Master"
                    Case 2  '---Template setting
                        strSection = "Template"
                End Select
                '---Cycle through folder entries
                For j As Int32 = 1 To 5
                    '---Get specific folder class entry in current global area (starting with master or template)
                    Select Case j
                        Case 1
                            strKeyName = "TMPL_Calendar"
                        Case 3
                            strKeyName = "TMPL_Inbox"
                        Case 4
                            strKeyName = "TMPL_SentMail"
                        Case 5
                            strKeyName = "TMPL_Tasks"
                    End Select
                    '---Check if setting for current folder exists
                    If RegistryKeyExists(strSection, strKeyName, strRegKey) Then
                        '---Read setting for current folder
                        Dim strFolderEntry As String = GetWinRegistryValue(strSection, strKeyName, strRegKey)
                        '---Check if value has been set (and if both settings match)
                        If strFolderEntry.Length > 0 Then
                            '---Check if we're reading the template or user level
                            Select Case i
                                ' First non-empty master value wins. A later, different one sets
                                ' the error flag and is dropped.
                                Case 1
                                    '---Check if a previous value has been detected
                                    If strTmpl_AccountId.Length > 0 Then
                                        '---If both values are differnt, we have a conflict
                                        If strTmpl_AccountId <> strFolderEntry Then
                                            '---Set flag to raise erro warning
                                            blnError = True
                                            '---Exit processing
                                            GoTo NextFolderEntry
                                        End If
                                    End If
                                    '---Since we did store a previous value then store current one for next pass
                                    strTmpl_AccountId = strFolderEntry
                                    ' The jump lands on the delete, so the master key is removed
                                    ' in either case.
                                    GoTo NextFolderEntry
                                Case 2
                                    '---Check if a previous value has been detected
                                    If strTmpl_FldrLinkAccountId.Length > 0 Then
                                        '---If both values are differnt, we have a conflict
                                        If strTmpl_FldrLinkAccountId <> strFolderEntry Then
                                            '---Set flag to raise erro warning
                                            blnError = True
                                        Else
                                            '---Since we did store a previous value then store current one for next pass
                                            strTmpl_FldrLinkAccountId = strFolderEntry
                                        End If
                                    Else
                                        '---Since we did store a previous value then store current one for next pass
                                        strTmpl_FldrLinkAccountId = strFolderEntry
                                    End If
                            End Select
                        End If
                    End If
' Every visited key is deleted, conflicting or not.
NextFolderEntry:
                    '---Remove key entry
                    DelWinRegistryKey(strSection, strKeyName, strRegKey)
                Next j
            Next i
            '---Now we need to compare the user bound values, since they may be different and, more importantly, different from any default values
            strSection = "User"
            '---We will compare variables from Outlook default folders with the ones tracked in registry, so get them from here
            Dim aryOlFolders As Dictionary(Of String, String) = GetOLUserFolders
            ' User folders not returned by GetOLUserFolders keep the old key.
            For Each objEntry As KeyValuePair(Of String, String) In aryOlFolders
                '---Get the name of each Outlook folder entry
                strKeyName = "FLDR_" & objEntry.Key
                '---Check if setting for current folder exists
                If RegistryKeyExists(strSection, strKeyName, strRegKey) Then
                    '---Read setting for current folder
                    Dim strFolderEntry As String = GetWinRegistryValue(strSection, strKeyName, strRegKey)
                    '---Check if value has been set (and if both settings match)
                    If strFolderEntry.Length > 0 Then
                        '---Check if a previous value has been detected
                        If strUser_FldrLinkAccountId.Length > 0 Then
                            '---If both values are differnt, we have a conflict
                            If strUser_FldrLinkAccountId <> strFolderEntry Then
                                '---Set flag to raise erro warning
                                blnError = True
                                '---Exit processing
                                GoTo NextEntry_user
                            End If
                        End If
                        '---Since we did store a previous value then store current one for next pass
                        strUser_FldrLinkAccountId = strFolderEntry
                    End If
                End If
NextEntry_user:
                '---Remove key entry
                DelWinRegistryKey(strSection, strKeyName, strRegKey)
            Next
            '---If we stored values, we'll now calculate it to the correct new value
            If strTmpl_AccountId.Length > 0 Then
                ' Master first, then User, then Template. An empty result writes nothing, and a
                ' later key in the list can overwrite the value stored for an earlier one.
                strNewAccountId = strTmpl_AccountId
            ElseIf strUser_FldrLinkAccountId.Length > 0 Then
                strNewAccountId = strUser_FldrLinkAccountId
            Else
                strNewAccountId = strTmpl_FldrLinkAccountId
            End If
            '---Next convert into new user value setting (which will only be placed if there are user bound values set to
            '   default setting in templates)
            If strNewAccountId.Length > 0 Then
                '---Set new value
                If Not SetWinRegistryValue("Database", KeyName_new, strNewAccountId, "User") Then blnError = True
            End If
        Next
        '---Done, report on (potential) error
        Return IIf(blnError, 1, 0)
    End Function

    ''' <summary>
    ''' Merges definitive and template values in one setting key, and advances entry to user space
    ''' </summary>
    ''' <param name="Section"></param>
    ''' <param name="KeyName"></param>
    ''' <remarks></remarks>
    Private Function ConvertStandardEntry(ByVal Section As String, ByVal KeyName As String) As Int32
        ' For each comma-separated key under Section, this reads the Master, Template and User
        ' values and deletes all three. It then writes the merged value to User. The result is 1
        ' after any conflict or failed write, otherwise 0.
        Dim strSection As String = String.Empty

        Dim strMaster As String
        Dim strTemplate As String
        Dim strUser As String
        Dim strValue As String

        Dim blnError As Boolean = False
        '---Split value into individual keys to be removed
        Dim aryRemoveKeys() As String
        ' Names are not trimmed. "A,B" gives "A" and "B", while "A, B" gives "A" and " B".
        aryRemoveKeys = Split(KeyName, ",")
        '---Loop through keys
        For Each strRegKey As String In aryRemoveKeys
            '---Reset conflict check variables
            strMaster = ""
            strTemplate = ""
            strUser = ""
            '---We need to check specific value of current key entry
            For i As Int32 = 1 To 3
                '---Get registry path to check
                Select Case i
                    Case 1  '---Master setting
                        strSection = "Master"
                    Case 2  '---Template setting
                        strSection = "Template"
                    Case 3  '---User setting
                        strSection = "User"
                End Select
                '---Check if setting for current entry exists
                If RegistryKeyExists(strSection, Section, strRegKey) Then
                    '---Read key entry value
                    Dim strEntry As String = GetWinRegistryValue(strSection, Section, strRegKey)
                    '---Check if value has been set in current area (and if both settings match)
                    If strEntry.Length > 0 Then
                        '---Check if we're reading the template or user level
                        Select Case i
                            Case 1
                                '---Check if a previous value has been detected
                                If strMaster.Length > 0 Then
                                    '---If both values are differnt, we have a conflict
                                    If strMaster <> strEntry Then
                                        '---Set flag to raise erro warning
                                        blnError = True
                                        '---Exit processing
                                        GoTo NextKeyEntry
                                    End If
                                End If
                                '---Since we did store a previous value then store current one for next pass
                                strMaster = strEntry
                                GoTo NextKeyEntry
                            Case 2
                                '---Check if a previous value has been detected
                                If strTemplate.Length > 0 Then
                                    '---If both values are differnt, we have a conflict
                                    If strTemplate <> strEntry Then
                                        '---Set flag to raise erro warning
                                        blnError = True
                                        '---Exit processing
                                        GoTo NextKeyEntry
                                    End If
                                End If
                                '---Since we did store a previous value then store current one for next pass
                                strTemplate = strEntry
                                GoTo NextKeyEntry
                            Case 3
                                '---Check if a previous value has been detected
                                If strUser.Length > 0 Then
                                    '---If both values are differnt, we have a conflict
                                    If strUser <> strEntry Then
                                        '---Set flag to raise erro warning
                                        blnError = True
                                    End If
                                Else
                                    '---Since we did store a previous value then store current one for next pass
                                    strUser = strEntry
                                End If
                        End Select
                    End If
                End If
                '---Remove key entry
NextKeyEntry:
                ' The User copy is deleted here too. It survives only because the merged value is
                ' written back to User after this loop, so that write must stay after the loop.
                DelWinRegistryKey(strSection, Section, strRegKey)
            Next i
            '---If we stored values, we'll now calculate it to the correct new value
            If strMaster.Length > 0 Then
                ' Master beats User, and User beats Template. Master "1", User "2", Template "3"
                ' gives "1"; with no master value it gives "2"; with only a template value it
                ' gives "3". A non-empty result for MailView, ApptView or TaskView is stored under
                ' CommView, so if several of these are listed, the last non-empty one wins.
                strValue = strMaster
            ElseIf strUser.Length > 0 Then
                strValue = strUser
            Else
                strValue = strTemplate
            End If
            '---Next convert into new user value setting (which will only be placed if there are user bound values set to
            '   default setting in templates)
            If strValue.Length > 0 Then
                '---Overwrite any legacy setting which was introduced by 8.5.2 and moved from 'View' category to 'CommView':
                If strRegKey = "MailView" OrElse strRegKey = "ApptView" OrElse strRegKey = "TaskView" Then strRegKey = "CommView"
                '---Set new value
                If Not SetWinRegistryValue(Section, strRegKey, strValue, "User") Then blnError = True
            End If
        Next
        '---Delete master sections
        DelWinRegistrySection("Master", Section)
        ' Together with the Master call just above, this removes the whole section, including
        ' entries not named in KeyName. It must therefore run after every listed key has been read
        ' and written to User.
        DelWinRegistrySection("Template", Section)
        '---Done, report on (potential) error
        Return IIf(blnError, 1, 0)
    End Function

    ''' <summary>
    ''' Deletes one key from all five template classes in Master and Template, and from every user
    ''' folder known to GetOLUserFolders. Values are not read or merged first. KeyName is a single
    ''' name and is not split at commas.
    ''' </summary>
    Private Sub RemoveDbModelEntry_Pers(ByVal KeyName As String)
        Dim strSection As String = String.Empty
        Dim strKeyName As String = String.Empty

        '---Cycle through all personal folders and check for key values
        For i As Int32 = 1 To 2
            '---Get registry path to check
            Select Case i
                Case 1  '---Master setting
                    strSection = "Master"
                Case 2  '---Template setting
                    strSection = "Template"
            End Select
            '---Cycle through folders (only folder classes going into user folder!)
            For j As Int32 = 1 To 5
                Select Case j
                    Case 1
                        strKeyName = "TMPL_Calendar"
                    Case 2
                        strKeyName = "TMPL_Contacts"
                    Case 3
                        strKeyName = "TMPL_Inbox"
                    Case 4
                        strKeyName = "TMPL_SentMail"
                    Case 5
                        strKeyName = "TMPL_Tasks"
                End Select
                '---Remove key in current folder
                DelWinRegistryKey(strSection, strKeyName, KeyName)
            Next
        Next
        '---Next remove all keys from user profile
        strSection = "User"
        '---We will compare variables from Outlook default folders with the ones tracked in registry, so get them from here
        Dim aryOlFolders As Dictionary(Of String, String) = GetOLUserFolders
        ' FLDR_ sections of folders not returned by GetOLUserFolders keep the key.
        For Each objEntry As KeyValuePair(Of String, String) In aryOlFolders
            '---Get the name of each Outlook folder entry
            strKeyName = "FLDR_" & objEntry.Key
            '---Remove key entry
            DelWinRegistryKey(strSection, strKeyName, KeyName)
        Next
    End Sub

    ''' <summary>
    ''' moves all mail link settings from master and template folders into user profile (without converting or error checking)
    ''' </summary>
    ''' <param name="DebugMessage"></param>
    ''' <remarks></remarks>
    Private Sub ConvertOldMailLinks(ByRef DebugMessage As String)
        ' DebugMessage is only appended to, never cleared, so text the caller passed in is kept.
        ' Each step adds a line ending in vbLf.
        DebugMessage = DebugMessage & "  - converting mail inbox from master templates:" & vbLf
        '---Convert mail inbox default settings
        ConvertMailLink(DebugMessage, "Master", "TMPL_Inbox", "Campaigns")
        ConvertMailLink(DebugMessage, "Master", "TMPL_Inbox", "Projects")
        ConvertMailLink(DebugMessage, "Master", "TMPL_Inbox", "Events")
        ConvertMailLink(DebugMessage, "Master", "TMPL_Inbox", "Support")
        '---Convert mail outbox default settings
        DebugMessage = DebugMessage & "  - converting mail outbox from master templates:" & vbLf
        ConvertMailLink(DebugMessage, "Master", "TMPL_SentMail", "Campaigns")
        ConvertMailLink(DebugMessage, "Master", "TMPL_SentMail", "Projects")
        ConvertMailLink(DebugMessage, "Master", "TMPL_SentMail", "Events")
        ConvertMailLink(DebugMessage, "Master", "TMPL_SentMail", "Support")
        '---Convert mail inbox default settings
        DebugMessage = DebugMessage & "  - converting mail inbox from standard templates:" & vbLf
        ConvertMailLink(DebugMessage, "Template", "TMPL_Inbox", "Campaigns")
        ConvertMailLink(DebugMessage, "Template", "TMPL_Inbox", "Projects")
        ConvertMailLink(DebugMessage, "Template", "TMPL_Inbox", "Events")
        ConvertMailLink(DebugMessage, "Template", "TMPL_Inbox", "Support")
        '---Convert mail outbox default settings
        DebugMessage = DebugMessage & "  - converting mail outbox from standard templates:" & vbLf
        ConvertMailLink(DebugMessage, "Template", "TMPL_SentMail", "Campaigns")
        ConvertMailLink(DebugMessage, "Template", "TMPL_SentMail", "Projects")
        ConvertMailLink(DebugMessage, "Template", "TMPL_SentMail", "Events")
        ConvertMailLink(DebugMessage, "Template", "TMPL_SentMail", "Support")
        '---Take care of user-bound settings (will create empty global key if none found)
        Dim aryUserFolders() As String = GetWinRegistrySubSections("User", "")
        ' Only sections starting with FLDR_ whose FolderType equals Mail are converted. With no
        ' user sections at all, only the master and template links are handled.
        If Not aryUserFolders Is Nothing AndAlso aryUserFolders.Length > 0 Then
            '---Log debug messages
            DebugMessage = DebugMessage & "  - converting mail folders of current user:" & vbLf
            '---Now convert all detected user mail folders
            For i As Int32 = 0 To aryUserFolders.GetUpperBound(0)
                '---We want to limit the user folders to mail source type methods
                If aryUserFolders(i).StartsWith("FLDR_") AndAlso GetWinRegistryValue("User", aryUserFolders(i), "FolderType") = "Mail" Then
                    '---Convert source entries for current user mail folder
                    ConvertMailLink(DebugMessage, "User", aryUserFolders(i), "Campaigns")
                    ConvertMailLink(DebugMessage, "User", aryUserFolders(i), "Projects")
                    ConvertMailLink(DebugMessage, "User", aryUserFolders(i), "Events")
                    ConvertMailLink(DebugMessage, "User", aryUserFolders(i), "Support")
                End If
            Next
        End If
    End Sub

#End Region

End Class
