' Stores the connector's global options and its per-folder configuration as registry values,
' reading them with GetRegistryValue and writing them with SetRegistryValue. The "General" section
' holds the global options, and each configured Outlook folder has its own "FLDR_<EntryID>"
' section. Getters turn the stored text into typed values: flags are true for any non-zero number,
' numbers are read with Val, and the settings with fixed ranges are clamped. The folder members
' list the subsections of "User" whose names start with "FLDR_" and read each folder's values
' through FolderEntry, which raises FolderWatchChanged when IncludeFolder changes. OL_CheckFolders
' and OLFolder_Remove prune folders that no longer exist, and the distribution helpers are built
' on GetOLFolders.
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class clsSettings : Implements IDisposable

    ''' <summary>
    ''' Connector mode that was last active, stored as its numeric value. Any number outside
    ''' 0..Local is read back or written as InActive.
    ''' </summary>
    Public Property LastMode As clsConnector.ConnectorMode
        Get
            Dim retVal As clsConnector.ConnectorMode
            ' The default passed here is the member's name, and Val of a name gives 0, so an unset
            ' key yields the mode whose value is 0.
            retVal = Val(Me.GetRegistryValue("General", "LastMode", clsConnector.ConnectorMode.InActive.ToString, False))
            If retVal < 0 OrElse retVal > clsConnector.ConnectorMode.Local Then retVal = clsConnector.ConnectorMode.InActive
            Return retVal
        End Get
        Set(value As clsConnector.ConnectorMode)
            ' When the NoModeSaving flag is set, assignments are dropped and the stored value
            ' keeps its previous content.
            If modConnector.NoModeSaving = False Then
                If value < 0 OrElse value > clsConnector.ConnectorMode.Local Then value = clsConnector.ConnectorMode.InActive
                Me.SetRegistryValue("General", "LastMode", Val(value).ToString, False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Time of the last local check as an OLE Automation date, stored with ten decimal places.
    ''' </summary>
    Public Property LastCheck_Local As Double
        Get
            Dim retVal As Double
            Try
                Dim tmpStr As String = Me.GetRegistryValue("General", "LastCheck_Local", "0", False)
                ' Swaps the decimal separator to the one modConnector.UseDecimalComma selects
                ' before Double.Parse runs. For example, "45000.5" becomes "45000,5" when the flag
                ' is set, so a value written under one separator convention still parses under the
                ' other.
                If modConnector.UseDecimalComma Then tmpStr = tmpStr.Replace(".", ",") Else tmpStr = tmpStr.Replace(",", ".")
                retVal = Double.Parse(tmpStr)
            Catch ex As Exception
                ' If the stored text can't be parsed, the current time is used, so a corrupt value
                ' counts as a check made just now; the error is logged.
                retVal = Now.ToOADate
                objLogger.Write(ex, "Error reading LastCheck_Local.", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            Return retVal
        End Get
        Set(value As Double)
            Me.SetRegistryValue("General", "LastCheck_Local", value.ToString("#0.0000000000"), False)
        End Set
    End Property

    ''' <summary>
    ''' Same storage, separator handling and error fallback as LastCheck_Local, but under the key
    ''' LastCheck_Net.
    ''' </summary>
    Public Property LastCheck_Net As Double
        Get
            Dim retVal As Double
            Try
                Dim tmpStr As String = Me.GetRegistryValue("General", "LastCheck_Net", "0", False)
                If modConnector.UseDecimalComma Then tmpStr = tmpStr.Replace(".", ",") Else tmpStr = tmpStr.Replace(",", ".")
                retVal = Double.Parse(tmpStr)
            Catch ex As Exception
                retVal = Now.ToOADate
                objLogger.Write(ex, "Error reading LastCheck_Net.", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            Return retVal
        End Get
        Set(value As Double)
            Me.SetRegistryValue("General", "LastCheck_Net", value.ToString("#0.0000000000"), False)
        End Set
    End Property

    ''' <summary>
    ''' The stored text is converted to Integer implicitly, not with Val, so a non-numeric value
    ''' raises a conversion exception in the caller. An unset key gives 0.
    ''' </summary>
    Public Property MaxEventRepeats() As Integer
        Get
            Return Me.GetRegistryValue("General", "MaxEventRepeats", "0", False)
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("General", "MaxEventRepeats", value.ToString("#0"), False)
        End Set
    End Property

    ''' <summary>
    ''' Read and written the same way as MaxEventRepeats, including the implicit String-to-Integer
    ''' conversion.
    ''' </summary>
    Public Property MaxSaveMailRepeats() As Integer
        Get
            Return Me.GetRegistryValue("General", "MaxSaveMailRepeats", "0", False)
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("General", "MaxSaveMailRepeats", value.ToString("#0"), False)
        End Set
    End Property

    ''' <summary>
    ''' Flag pattern used by all the Boolean settings below: any stored text whose Val is non-zero
    ''' reads as True, and an unset key falls back to the default given here ("0", so False).
    ''' </summary>
    Public Property DumpForwards As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "DumpForwards", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "DumpForwards", Val(value).ToString, False)
        End Set
    End Property

    Public Property DumpForward_AllFolders As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "DumpForward_AllFolders", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "DumpForward_AllFolders", Val(value).ToString, False)
        End Set
    End Property

    Public Property DumpMeetingItems As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "DumpMeetingItems", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "DumpMeetingItems", Val(value).ToString, False)
        End Set
    End Property

    Public Property SupportApptDragDrop As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "SupportApptDragDrop", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "SupportApptDragDrop", Val(value).ToString, False)
        End Set
    End Property

    Public Property DumpTaskRequestItems As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "DumpTaskRequestItems", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "DumpTaskRequestItems", Val(value).ToString, False)
        End Set
    End Property

    Public Property ContactInfoInBody As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "ContactInfoInBody", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "ContactInfoInBody", Val(value).ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Unlike most flags, this one defaults to "1", so it is on until it is explicitly switched
    ''' off.
    ''' </summary>
    Public Property Auto_InspectorPane As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "Auto_InspectorPane", "1", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "Auto_InspectorPane", Val(value).ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "1", so it is on when no value has been stored.
    ''' </summary>
    Public Property Use_MailAssignmentPanel As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "Use_MailAssignmentPanel", "1", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "Use_MailAssignmentPanel", Val(value).ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "1", so it is on when no value has been stored.
    ''' </summary>
    Public Property Auto_MailAssignmentPanel As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "Auto_MailAssignmentPanel", "1", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "Auto_MailAssignmentPanel", Val(value).ToString, False)
        End Set
    End Property

    Public Property FirstLinkOnly As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "FirstLinkOnly", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "FirstLinkOnly", Val(value).ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Kept separately for each range by appending RangeName to the key. For example, RangeName
    ''' "Contacts" uses "LastSearchField_Contacts". An unset key gives an empty string.
    ''' </summary>
    Public Property LastSearchField(ByVal RangeName As String) As String
        Get
            Return GetRegistryValue("General", "LastSearchField_" & RangeName, "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("General", "LastSearchField_" & RangeName, value, False)
        End Set
    End Property

    ''' <summary>
    ''' Per-range value under "LastSortOptions_" plus RangeName, stored as free text. An unset key
    ''' gives an empty string.
    ''' </summary>
    Public Property LastSortOptions(ByVal RangeName As String) As String
        Get
            Return GetRegistryValue("General", "LastSortOptions_" & RangeName, "", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("General", "LastSortOptions_" & RangeName, value, False)
        End Set
    End Property
    ''' <summary>
    ''' Per-range search mode. Only the setter enforces the range, so a value placed in the registry
    ''' by other means comes back unchanged.
    ''' </summary>
    Public Property LastSearchMode(ByVal RangeName As String) As Integer
        Get
            Return Val(GetRegistryValue("General", "LastSearchMode_" & RangeName, "0", False))
        End Get
        Set(value As Integer)
            ' Any value outside 0..1 is stored as 0; for example, assigning 2 writes "0".
            Select Case value
                Case 0 To 1
                Case Else
                    value = 0
            End Select
            Me.SetRegistryValue("General", "LastSearchMode_" & RangeName, value.ToString, False)
        End Set
    End Property

    Public Property AlwaysRefreshLetterAddress As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "AlwaysRefreshLetterAddress", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "AlwaysRefreshLetterAddress", Val(value).ToString, False)
        End Set
    End Property

    Public Property OldLetterAddressFormat As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "OldLetterAddressFormat", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "OldLetterAddressFormat", Val(value).ToString, False)
        End Set
    End Property

    Public Property MailTasks_AskOnDump As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "MailTasks_AskOnDump", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "MailTasks_AskOnDump", Val(value).ToString, False)
        End Set
    End Property

    Public Property WinTopMost_Off As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "WinTopMost_Off", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "WinTopMost_Off", Val(value).ToString, False)
        End Set
    End Property

    Public Property WinTopMost_IncludeOLMain As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "WinTopMost_IncludeOLMain", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "WinTopMost_IncludeOLMain", Val(value).ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Stored under the key "Database_RightsFunction", which differs from the property name. An
    ''' unset key gives 0.
    ''' </summary>
    Public Property Db_RightsFunction As Integer
        Get
            Return Val(Me.GetRegistryValue("General", "Database_RightsFunction", "0", False))
        End Get
        Set(value As Integer)
            ' Only 0 through 3 are kept; for example, assigning 7 or -1 writes "0".
            Select Case value
                Case 0 To 3
                Case Else
                    value = 0
            End Select
            Me.SetRegistryValue("General", "Database_RightsFunction", value.ToString, False)
        End Set
    End Property

    Public Property ContactDisplayName As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "ContactDisplayName", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "ContactDisplayName", Val(value).ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 15 when unset. The setter writes the number without any range check.
    ''' </summary>
    Public Property ContactDisplayName_MaxLength As Integer
        Get
            Return Val(Me.GetRegistryValue("General", "ContactDisplayName_MaxLength", "15", False))
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("General", "ContactDisplayName_MaxLength", value.ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "[" when unset, and ContactDisplayName_StopChar defaults to "]". Both are stored
    ''' as given, with no length check.
    ''' </summary>
    Public Property ContactDisplayName_StartChar As String
        Get
            Return Me.GetRegistryValue("General", "ContactDisplayName_StartChar", "[", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("General", "ContactDisplayName_StartChar", value, False)
        End Set
    End Property

    Public Property ContactDisplayName_StopChar As String
        Get
            Return Me.GetRegistryValue("General", "ContactDisplayName_StopChar", "]", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("General", "ContactDisplayName_StopChar", value, False)
        End Set
    End Property

    Public Property DataModelChecked As Boolean
        Get
            Return Val(Me.GetRegistryValue("General", "DataModelChecked", "0", False)) <> 0
        End Get
        Set(value As Boolean)
            Me.SetRegistryValue("General", "DataModelChecked", Val(value).ToString, False)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "crx" when unset.
    ''' </summary>
    Public Property CRX_Extension As String
        Get
            Return Me.GetRegistryValue("General", "CRX_Extension", "crx", False)
        End Get
        Set(value As String)
            Me.SetRegistryValue("General", "CRX_Extension", value, False)
        End Set
    End Property

    ''' <summary>
    ''' Tells whether a folder has a stored configuration. If it is found only by path,
    ''' Folder_EntryID (ByRef) is overwritten with the ID taken from the matching section, so the
    ''' caller continues with the stored ID. A FolderPath passed in is compared unchanged against
    ''' lowercased stored paths, so it must already be lowercase to match.
    ''' </summary>
    Public Function OLFolderExists(ByRef Folder_EntryID As String, Optional FolderPath As String = "") As Boolean
        Dim retVal As Boolean = False
        Try
            ' User sections take precedence. Template sections are consulted only when the User
            ' section has no subsections, and their section name is mapped through
            ' GetTemplateFolderName.
            Dim strKeys() As String = Me.GetWinRegistrySubSections("User", "")
            Dim strSection As String
            If Not strKeys Is Nothing AndAlso strKeys.Length > 0 Then
                strSection = "FLDR_" & Folder_EntryID
            Else
                strKeys = Me.GetWinRegistrySubSections("Template", "")
                If Not strKeys Is Nothing AndAlso strKeys.Length > 0 Then
                    strSection = Me.GetTemplateFolderName("FLDR_" & Folder_EntryID)
                Else
                    strSection = ""
                End If
            End If
            ' Needs both a non-empty list of keys and a non-empty section name; an empty mapped
            ' template name ends the check with False.
            If Not strKeys Is Nothing AndAlso strKeys.Length > 0 AndAlso strSection.Length > 0 Then
                ' First an exact match on the section name; the path comparison below runs only
                ' when that fails.
                retVal = Array.IndexOf(strKeys, strSection) > -1
                If Not retVal Then
                    If FolderPath.Trim.Length = 0 Then
                        ' With no path supplied, the path is resolved from Outlook and lowercased.
                        ' If the folder can't be found, the path stays empty and the result stays
                        ' False.
                        Dim objFolder As Outlook.MAPIFolder = modConnector.GetFolderObject(Folder_EntryID)
                        If Not objFolder Is Nothing Then FolderPath = modConnector.GetFolderPath(objFolder).ToLower
                    End If
                    If FolderPath.Trim.Length > 0 Then
                        For intLoop As Integer = strKeys.GetLowerBound(0) To strKeys.GetUpperBound(0)
                            ' Compares against each stored FolderPath in lowercase and stops at
                            ' the first match. Substring(5) then strips the five-character "FLDR_"
                            ' prefix: "FLDR_00AB" gives "00AB".
                            If Me.GetRegistryValue(strKeys(intLoop), "FolderPath", "", False).ToLower = FolderPath Then
                                Folder_EntryID = strKeys(intLoop).Substring(5)
                                retVal = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                objLogger.Write("No sections found in current configuration", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO_L3, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, and the function returns whatever retVal held at
            ' that point.
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Removes the configuration of every folder in the User section that can no longer be used. A
    ''' folder counts as gone if its lookup returns Nothing, if the lookup throws, or if its direct
    ''' parent is the Deleted Items folder; folders nested deeper under Deleted Items are not
    ''' detected.
    ''' </summary>
    Public Sub OL_CheckFolders()
        Dim strKeys() As String
        Dim olFolder As String
        Dim objFolder As Object = Nothing
        Try
            strKeys = Me.GetWinRegistrySubSections("User", "")
            If Not strKeys Is Nothing AndAlso strKeys.Length > 0 Then
                Dim intLoop As Integer
                ' Deleted Items' EntryID is read once before the loop and compared by string
                ' against each folder's parent.
                Dim olDeletedItemsID As String = objConnector.objOL_NS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems).EntryID
                For intLoop = 0 To strKeys.Length - 1
                    If strKeys(intLoop).StartsWith("FLDR_") Then
                        ' Takes the text after the last "FLDR_" in the name, so "FLDR_00AB" gives
                        ' "00AB".
                        olFolder = strKeys(intLoop).Substring(strKeys(intLoop).LastIndexOf("FLDR_") + 5)
                        Try
                            objFolder = modConnector.GetFolderObject(olFolder)
                            If Not objFolder Is Nothing Then
                                ' objFolder is a late-bound Object, so Parent.EntryID is resolved
                                ' at run time. A folder in Deleted Items is released and nulled
                                ' here so that the removal step below treats it as missing.
                                If objFolder.Parent.EntryID = olDeletedItemsID Then DisposeObject(objFolder) : objFolder = Nothing
                            Else
                                objLogger.Write("Folder with ID " & olFolder & " not found!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_WARNING_L1, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        Catch
                            objFolder = Nothing
                        End Try
                        If objFolder Is Nothing Then
                            ' Listeners are told the folder is no longer watched before its
                            ' section is deleted, while its settings can still be read.
                            RaiseEvent FolderWatchChanged(olFolder, False)
                            OLFolder_Remove(olFolder)
                        End If
                    End If
                    ' Releases each resolved folder within its own iteration. Resetting the
                    ' variable keeps a non-"FLDR_" key from acting on the previous iteration's
                    ' folder.
                    If Not objFolder Is Nothing Then DisposeObject(objFolder)
                    objFolder = Nothing
                Next
                DisposeObject(objFolder)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clears IsDefaultSyncFolder (sets it to "0") on every configured folder whose FolderType
    ''' equals the given type. Writing through FolderEntry raises no event here, because only
    ''' IncludeFolder changes do.
    ''' </summary>
    Public Sub Reset_DefaultFolder(ByVal FolderType As String)
        Try
            Dim strKeys() As String
            Dim olFolder As String
            strKeys = Me.GetWinRegistrySubSections("User", "")
            If Not strKeys Is Nothing AndAlso strKeys.Length > 0 Then
                For intLoop As Integer = 0 To strKeys.Length - 1
                    If strKeys(intLoop).StartsWith("FLDR_") Then
                        olFolder = strKeys(intLoop).Substring(strKeys(intLoop).LastIndexOf("FLDR_") + 5)
                        If Me.FolderEntry(olFolder, "FolderType") = FolderType Then Me.FolderEntry(olFolder, "IsDefaultSyncFolder") = "0"
                    End If
                Next
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a map from folder ID to FolderName for folders whose IncludeFolder is non-zero and
    ''' whose Mode is not 1. Folders with Mode 1 are logged as manual-sync-only and left out. If
    ''' there are no sections the map is empty, and after an error it holds whatever was added
    ''' before the failure.
    ''' </summary>
    Public ReadOnly Property OL_WatchFolders As Dictionary(Of String, String)
        Get
            Dim dctRetVal As New Dictionary(Of String, String)
            Try
                Dim strKeys() As String
                Dim olFolder As String
                strKeys = Me.GetWinRegistrySubSections("User", "")
                If Not strKeys Is Nothing AndAlso strKeys.Length > 0 Then
                    For intLoop As Integer = 0 To strKeys.Length - 1
                        If strKeys(intLoop).StartsWith("FLDR_") Then
                            olFolder = strKeys(intLoop).Substring(strKeys(intLoop).LastIndexOf("FLDR_") + 5)
                            If Val(Me.FolderEntry(olFolder, "IncludeFolder")) <> 0 Then
                                objLogger.Write("Folder found: " & Me.FolderEntry(olFolder, "FolderName"), UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO_L3, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                If Val(Me.FolderEntry(olFolder, "Mode")) <> 1 Then
                                    With dctRetVal
                                        ' Skips an ID that is already in the map instead of
                                        ' letting Add throw.
                                        If Not .ContainsKey(olFolder) Then
                                            .Add(olFolder, Me.FolderEntry(olFolder, "FolderName"))
                                            objLogger.Write("Folder '" & Me.FolderEntry(olFolder, "FolderName") & "' added to watch list", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO_L3, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                        End If
                                    End With
                                Else
                                    objLogger.Write("Folder '" & Me.FolderEntry(olFolder, "FolderName") & "' ignored due to 'manual sync only' option", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO_L3, Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            Return dctRetVal
        End Get
    End Property

    ''' <summary>
    ''' True as soon as one included folder has cRMSyncMode equal to EntryRecognition.All. The loop
    ''' stops at the first such folder, and the result is False when there are no sections or an
    ''' error occurs.
    ''' </summary>
    Public ReadOnly Property HasAllContactsFolders As Boolean
        Get
            Dim retVal As Boolean = False
            Try
                Dim strKeys() As String
                Dim olFolder As String
                strKeys = Me.GetWinRegistrySubSections("User", "")
                If Not strKeys Is Nothing AndAlso strKeys.Length > 0 Then
                    For intLoop As Integer = 0 To strKeys.Length - 1
                        If strKeys(intLoop).StartsWith("FLDR_") Then
                            olFolder = strKeys(intLoop).Substring(strKeys(intLoop).LastIndexOf("FLDR_") + 5)
                            If Val(Me.FolderEntry(olFolder, "IncludeFolder")) <> 0 AndAlso Val(Me.FolderEntry(olFolder, "cRMSyncMode")) = EntryRecognition.All Then
                                retVal = True
                                Exit For
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Return a collection of folders of the given type with their paths.
    ''' </summary>
    Public ReadOnly Property GetOLFolders(ByVal FolderType As String, Optional ByVal ExceptFolderID As String = "", Optional ByVal ActiveOnly As Boolean = False) As Dictionary(Of String, String)
        Get
            ' "Distribution" is not a stored FolderType. It selects Contact folders and adds two
            ' extra conditions below. For example, GetOLFolders("Distribution", "", True) returns
            ' included Contact folders with cRMSyncMode 5 and a non-blank Distribution value.
            Dim blnDist As Boolean = False
            If FolderType = "Distribution" Then
                FolderType = "Contact"
                blnDist = True
            End If
            Dim Folders As New Dictionary(Of String, String)
            Try
                Dim Section() As String = Me.GetWinRegistrySubSections("User", "")
                If Not Section Is Nothing AndAlso Section.Length > 0 Then
                    Dim folderID As String
                    Dim blnIsValid As Boolean
                    For intLoop As Integer = 0 To Section.Length - 1
                        blnIsValid = Section(intLoop).StartsWith("FLDR_")
                        If blnIsValid Then
                            ' Unlike the other loops, this one strips a fixed five-character
                            ' prefix instead of searching for the last "FLDR_".
                            folderID = Section(intLoop).Substring(5)
                            If ActiveOnly Then
                                blnIsValid = Val(Me.FolderEntry(folderID, "IncludeFolder")) <> 0
                            Else
                                blnIsValid = True
                            End If
                            If blnDist Then
                                ' The distribution conditions are combined with the ActiveOnly
                                ' result, so a folder must pass both.
                                blnIsValid = blnIsValid AndAlso (Val(Me.FolderEntry(folderID, "cRMSyncMode")) = 5) AndAlso (Me.FolderEntry(folderID, "Distribution").Trim.Length > 0)
                            End If
                            ' The type match is exact and case-sensitive. ExceptFolderID drops one
                            ' folder from the result, and each value in the map is that folder's
                            ' stored FolderPath.
                            If blnIsValid AndAlso (FolderType = Me.FolderEntry(folderID, "FolderType") And folderID <> ExceptFolderID) Then
                                Folders.Add(folderID, Me.FolderEntry(folderID, "FolderPath"))
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            Return Folders
        End Get
    End Property

    ''' <summary>
    ''' Comma-separated list of the Distribution values of the active distribution folders, each
    ''' formatted by objDb.GetSQLGUID.
    ''' </summary>
    Public ReadOnly Property GetDistFolderSIDs() As String
        Get
            Dim retVal As String = String.Empty
            Dim lstFolders As Dictionary(Of String, String) = Me.GetOLFolders("Distribution", "", True)
            If lstFolders.Count > 0 Then
                For Each KVP As KeyValuePair(Of String, String) In lstFolders
                    Dim fldrID As String = New clsFolderSettings(KVP.Key).Item("Distribution")
                    retVal &= "," & objConnector.objDb.GetSQLGUID(fldrID)
                Next
                ' Strips the leading comma that the loop adds, so two folders give "A,B" instead
                ' of ",A,B". When no folders match, the result is an empty string.
                If retVal.Length > 0 Then retVal = retVal.Substring(1)
            End If
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Return the IDs of the active distribution folders whose distribution ID is in the given list.
    ''' </summary>
    ''' <param name="lstSIDs">Distribution IDs to look for</param>
    Public ReadOnly Property GetDistFolderIDs(ByVal lstSIDs As List(Of String)) As List(Of String)
        Get
            Dim retVal As New List(Of String)
            Dim lstFolders As Dictionary(Of String, String) = Me.GetOLFolders("Distribution", "", True)
            If lstFolders.Count > 0 Then
                For Each KVP As KeyValuePair(Of String, String) In lstFolders
                    ' Unlike GetDistFolderSIDs, the raw Distribution value is compared here
                    ' without GetSQLGUID formatting, using the case-sensitive List.Contains.
                    Dim fldrID As String = New clsFolderSettings(KVP.Key).Item("Distribution")
                    If lstSIDs.Contains(fldrID) Then
                        retVal.Add(KVP.Key)
                    End If
                Next
            End If
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Return all configured user folders with their paths.
    ''' </summary>
    Public ReadOnly Property GetOLUserFolders() As Dictionary(Of String, String)
        Get
            ' Every "FLDR_" section in User, mapping folder ID to stored FolderPath, with no
            ' filter on type or IncludeFolder.
            Dim Folders As New Dictionary(Of String, String)
            Try
                Dim Section() As String = Me.GetWinRegistrySubSections("User", "")
                If Not Section Is Nothing AndAlso Section.Length > 0 Then
                    Dim folderID As String
                    For intLoop As Integer = 0 To Section.Length - 1
                        If Section(intLoop).StartsWith("FLDR_") Then
                            folderID = Section(intLoop).Substring(5)
                            Folders.Add(folderID, Me.FolderEntry(folderID, "FolderPath"))
                        End If
                    Next
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            Return Folders
        End Get
    End Property

    ''' <summary>
    ''' Get the keys stored for the given folder
    ''' </summary>
    Public ReadOnly Property GetOLFolderKeys(ByVal Folder_EntryID As String) As String()
        Get
            ' Returns the key names from the folder's section under User, whatever
            ' GetWinRegistrySubKeys gives for that path.
            Return Me.GetWinRegistrySubKeys("User", "FLDR_" & Folder_EntryID)
        End Get
    End Property
    ''' <summary>
    ''' Folder specific value
    ''' </summary>
    Public Property FolderEntry(ByVal Folder_EntryID As String, ByVal Key As String) As String
        Get
            ' Returns an empty string when the key or the whole folder section is missing.
            Return Me.GetRegistryValue("FLDR_" & Folder_EntryID, Key, "", False)
        End Get
        Set(ByVal value As String)
            ' The old value is read before the write so that an IncludeFolder change can be
            ' detected.
            Dim strOldValue As String = Me.GetRegistryValue("FLDR_" & Folder_EntryID, Key, "", False)
            Me.SetRegistryValue("FLDR_" & Folder_EntryID, Key, value, False)
            ' The comparison is on text, so changing "1" to "-1" raises FolderWatchChanged(id,
            ' True) even though the folder stays on. Writing the same text again raises nothing.
            If Key = "IncludeFolder" And strOldValue <> value Then
                RaiseEvent FolderWatchChanged(Folder_EntryID, Val(value) <> 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Remove a folder and all its entries from the registry
    ''' </summary>
    ''' <param name="Folder_EntryID">Entry ID of the folder</param>
    Public Sub OLFolder_Remove(ByVal Folder_EntryID As String)
        ' Deletes the whole folder section without raising FolderWatchChanged; OL_CheckFolders
        ' raises that event itself before calling this.
        Me.DelWinRegistrySection("User", "FLDR_" & Folder_EntryID)
    End Sub

    ''' <summary>
    ''' Stored under the key "WatchInterval", with a default of 10000. The setter writes the number
    ''' without any range check.
    ''' </summary>
    Public Property SQL_WatchInterval As Integer
        Get
            Return Val(Me.GetRegistryValue("General", "WatchInterval", "10000", False))
        End Get
        Set(value As Integer)
            Me.SetRegistryValue("General", "WatchInterval", value.ToString, False)
        End Set
    End Property

End Class
