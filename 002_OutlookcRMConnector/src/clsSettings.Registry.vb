' Stores the connector's settings as string values under
' HKEY_CURRENT_USER\Software\WELROTRA\<product name>, in a User tree and a Template tree, each
' split into sections. Typed properties read through GetRegistryValue. It answers from the
' in-memory ValueBuffer collection keyed "Section|Key", and on a miss it takes the user value,
' then a matching template section's value (only for FLDR_ sections), then a default, and caches
' whatever it settles on. Writes go through SetRegistryValue, which updates the cache first and
' then writes to the User tree, optionally encrypted. The registry helpers open or create keys on
' each call and log exceptions through objLogger instead of throwing, turning failures into empty
' strings, False or Nothing.
Imports Microsoft.Win32

Partial Public Class clsSettings
    Implements IDisposable

    ''' <summary>
    ''' The cached string is converted implicitly to Integer, so a stored value that is not numeric
    ''' makes the getter throw; the setter's "#0" format always writes at least one digit, e.g. 0
    ''' gives "0" and 12 gives "12".
    ''' </summary>
    Public Property MeetingSupport As Integer
        Get
            Return GetRegistryValue("General", "MeetingSupport", "0")
        End Get
        Set(value As Integer)
            SetRegistryValue("General", "MeetingSupport", value.ToString("#0"))
        End Set
    End Property
    ''' <summary>
    ''' Like each string property below, reads the same-named value from the Database section with
    ''' an empty default, so an unset name comes back as "" rather than Nothing; after the first
    ''' read the value comes from ValueBuffer until a setter replaces the entry.
    ''' </summary>
    Public Property Table_VERTEILER As String
        Get
            Return GetRegistryValue("Database", "Table_VERTEILER", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "Table_VERTEILER", value)
        End Set
    End Property
    Public Property VERT_SID As String
        Get
            Return GetRegistryValue("Database", "VERT_SID", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "VERT_SID", value)
        End Set
    End Property
    Public Property VERT_Name As String
        Get
            Return GetRegistryValue("Database", "VERT_Name", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "VERT_Name", value)
        End Set
    End Property
    Public Property VERT_ErfDat As String
        Get
            Return GetRegistryValue("Database", "VERT_ErfDat", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "VERT_ErfDat", value)
        End Set
    End Property
    Public Property VERT_ErfUser As String
        Get
            Return GetRegistryValue("Database", "VERT_ErfUser", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "VERT_ErfUser", value)
        End Set
    End Property
    Public Property VERT_LastDat As String
        Get
            Return GetRegistryValue("Database", "VERT_LastDat", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "VERT_LastDat", value)
        End Set
    End Property
    Public Property VERT_LastUser As String
        Get
            Return GetRegistryValue("Database", "VERT_LastUser", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "VERT_LastUser", value)
        End Set
    End Property
    ''' <summary>
    ''' Same read/write pattern as the group above, for the second set of Database value names,
    ''' which equal the property names.
    ''' </summary>
    Public Property Table_zVERTEILER As String
        Get
            Return GetRegistryValue("Database", "Table_zVERTEILER", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "Table_zVERTEILER", value)
        End Set
    End Property
    Public Property zVERT_SID As String
        Get
            Return GetRegistryValue("Database", "zVERT_SID", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_SID", value)
        End Set
    End Property
    Public Property zVERT_RECID_Vert As String
        Get
            Return GetRegistryValue("Database", "zVERT_RECID_Vert", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_RECID_Vert", value)
        End Set
    End Property
    Public Property zVERT_SID_Firma As String
        Get
            Return GetRegistryValue("Database", "zVERT_SID_Firma", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_SID_Firma", value)
        End Set
    End Property
    Public Property zVERT_SID_Pers As String
        Get
            Return GetRegistryValue("Database", "zVERT_SID_Pers", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_SID_Pers", value)
        End Set
    End Property
    Public Property zVERT_ErfDat As String
        Get
            Return GetRegistryValue("Database", "zVERT_ErfDat", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_ErfDat", value)
        End Set
    End Property
    Public Property zVERT_ErfUser As String
        Get
            Return GetRegistryValue("Database", "zVERT_ErfUser", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_ErfUser", value)
        End Set
    End Property
    Public Property zVERT_LastDat As String
        Get
            Return GetRegistryValue("Database", "zVERT_LastDat", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_LastDat", value)
        End Set
    End Property
    Public Property zVERT_LastUser As String
        Get
            Return GetRegistryValue("Database", "zVERT_LastUser", "")
        End Get
        Set(value As String)
            SetRegistryValue("Database", "zVERT_LastUser", value)
        End Set
    End Property

    Private Function ValueBuffer_Get(SectionName As String, KeyName As String) As String
        ' Returned when the buffer has not been created yet or holds no entry for the key;
        ' GetRegistryValue tests for exactly this text to decide whether to go to the registry.
        Dim result As String = "(NotFoundInValueBuffer)"
        ' Section and key are joined with "|" so the same key name in different sections gets
        ' separate cache entries, e.g. "General|MeetingSupport".
        Dim strKey As String = SectionName & "|" & KeyName

        If (Not ValueBuffer Is Nothing) Then
            If (ValueBuffer.Contains(strKey)) Then
                result = ValueBuffer.Item(strKey).ToString
            End If
        End If

        Return result
    End Function

    Private Function ValueBuffer_Set(SectionName As String, KeyName As String, Value As String) As Boolean
        ValueBuffer_Set = False
        Dim strKey As String = SectionName & "|" & KeyName

        Try
            If (ValueBuffer Is Nothing) Then
                ValueBuffer = New Collection
            End If
            With ValueBuffer
                ' Collection.Add throws on a duplicate key, so an existing entry is removed first
                ' to turn the call into an overwrite.
                If (.Contains(strKey)) Then
                    .Remove(strKey)
                End If
                .Add(Value, strKey)
            End With
            ' Any exception during creation, removal or add is swallowed and leaves the result
            ' False; GetRegistryValue and SetRegistryValue both ignore the result.
            ValueBuffer_Set = True
        Catch
        End Try
    End Function

    Private Function GetRegistryValue(SectionName As String, KeyName As String, DefaultValue As String, Optional ByVal DeCrypt As Boolean = False) As String
        Dim BufferReturn As String
        ' The two logger keys skip the cache lookup, so they are re-read from the registry on
        ' every call even though their result is still stored in the buffer below.
        Select Case KeyName
            Case "cmbtLogger", "cmbtLogger_Error"
                BufferReturn = "(NotFoundInValueBuffer)"
            Case Else
                BufferReturn = ValueBuffer_Get(SectionName, KeyName)
        End Select

        If BufferReturn = "(NotFoundInValueBuffer)" Then
            BufferReturn = ""

            ' GetWinRegistryValue returns "" rather than Nothing for a missing value, so an absent
            ' user value shows up here as an empty string.
            Dim CurrUserValue As String = Me.GetWinRegistryValue("User", SectionName, KeyName)
            Dim TemplateValue As String = String.Empty
            ' Only sections whose names start with FLDR_ get a template fallback, and the template
            ' section is found by matching FolderType and FolderName rather than by section name.
            If SectionName.StartsWith("FLDR_") Then
                TemplateValue = Me.GetWinRegistryValue("Template", Me.GetTemplateFolderName(SectionName), KeyName)
            End If

            ' Precedence is user value, then template value, then DefaultValue: for FLDR_AB12 with
            ' no user value and a matched template holding "1", the result is "1"; with both empty
            ' it becomes DefaultValue.
            If (CurrUserValue IsNot Nothing) AndAlso (CurrUserValue.Length > 0) Then
                BufferReturn = CurrUserValue
            ElseIf (TemplateValue IsNot Nothing) AndAlso (TemplateValue.Length > 0) Then
                BufferReturn = TemplateValue
            End If
            ' Decryption runs on whatever was found before the default is applied, so DefaultValue
            ' is returned as given and is not decrypted.
            If (DeCrypt) Then
                BufferReturn = objCrypting.Decrypt_128Bit(BufferReturn, Crypting_GetINIKey())
            End If
            If BufferReturn.Length = 0 Then
                BufferReturn = DefaultValue
            End If

            ' Caches the value under the section it was asked for (not the template's name).
            ValueBuffer_Set(SectionName, KeyName, BufferReturn)
        End If

        Return BufferReturn
    End Function

    Private Function GetWinRegistryValue(SourceName As String, SectionName As String, KeyName As String) As String
        Dim pKey As RegistryKey
        Dim result As String = String.Empty

        Try
            ' CreateSubKey opens the key or creates the whole path, so even a read leaves an empty
            ' section key behind when the section did not exist.
            pKey = Registry.CurrentUser.CreateSubKey("Software\WELROTRA\" & My.Application.Info.ProductName & "\" & SourceName & "\" & SectionName)
            If pKey IsNot Nothing Then
                ' GetValue returns an Object, Nothing when the value is missing, which is
                ' converted implicitly to String and turned into "" below.
                result = pKey.GetValue(KeyName)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            pKey = Nothing
        End Try

        If result Is Nothing Then result = ""

        Return result
    End Function

    Public ReadOnly Property GetWinRegistrySubSections(Section As String, Optional ByVal SubPath As String = "") As String()
        Get
            Dim pKey As RegistryKey
            Dim KeyNames() As String = Nothing

            Try
                ' OpenSubKey only opens, so a missing key leaves KeyNames as Nothing and creates
                ' nothing; callers must handle Nothing as well as an empty array.
                pKey = Registry.CurrentUser.OpenSubKey("Software\WELROTRA\" & My.Application.Info.ProductName & "\" & Section & IIf(SubPath.Length > 0, "\" & SubPath, ""))
                If (Not pKey Is Nothing) Then
                    KeyNames = pKey.GetSubKeyNames()
                    ' Mono's registry gives subkey names back in lower case; the folder sections are
                    ' FLDR_ and an EntryID in upper-case hex, as written.
                    For i As Integer = 0 To KeyNames.Length - 1
                        If KeyNames(i).StartsWith("fldr_", StringComparison.Ordinal) Then
                            ' For example "fldr_00ab12" becomes "FLDR_00AB12", while "fldr_abc_x"
                            ' becomes "FLDR_abc_x" because its tail is not made only of lower-case
                            ' hex digits.
                            KeyNames(i) = "FLDR_" & If(System.Text.RegularExpressions.Regex.IsMatch(KeyNames(i).Substring(5), "^[0-9a-f]+$"), KeyNames(i).Substring(5).ToUpperInvariant, KeyNames(i).Substring(5))
                        End If
                    Next
                End If
            Catch eR As Exception
                ' Any exception discards names already read, so the caller gets Nothing rather
                ' than a partial list.
                KeyNames = Nothing
                objLogger.Write(eR, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            Finally
                pKey = Nothing
            End Try

            Return KeyNames
        End Get
    End Property

    ''' <summary>
    ''' Returns the value names stored inside the key, not its subkeys, e.g. the setting names of
    ''' one section; Nothing when the key is missing or reading fails.
    ''' </summary>
    Public ReadOnly Property GetWinRegistrySubKeys(Section As String, Optional ByVal SubPath As String = "") As String()
        Get
            Dim pKey As RegistryKey
            Dim RegPath As String = "Software\WELROTRA\" & My.Application.Info.ProductName & "\" & Section & IIf(SubPath.Length > 0, "\" & SubPath, "")
            Dim KeyNames() As String = Nothing

            Try
                pKey = Registry.CurrentUser.OpenSubKey(RegPath)
                If (Not pKey Is Nothing) Then
                    KeyNames = pKey.GetValueNames
                End If
            Catch eR As Exception
                KeyNames = Nothing
                objLogger.Write(eR, "Failed to get value for key: '" & RegPath & "'.", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            Finally
                pKey = Nothing
            End Try

            Return KeyNames
        End Get
    End Property

    Private Function SetRegistryValue(SectionName As String, KeyName As String, NewValue As String, Optional ByVal EnCrypt As Boolean = False) As Boolean
        Dim result As Boolean

        ' The cache receives the plain value before encryption, so a later GetRegistryValue with
        ' DeCrypt returns this buffered plain text without decrypting, while the registry holds
        ' the encrypted form.
        Call Me.ValueBuffer_Set(SectionName, KeyName, NewValue)
        If EnCrypt Then
            NewValue = objCrypting.Encrypt_128Bit(NewValue, Crypting_GetINIKey())
        End If
        ' This path writes only to the User tree; if the registry write fails it returns False,
        ' but the cache already holds the new value.
        result = Me.SetWinRegistryValue(SectionName, KeyName, NewValue, "User")

        Return result
    End Function

    Private Function SetWinRegistryValue(SectionName As String, KeyName As String, NewValue As String, Optional ByVal SourceName As String = "User") As Boolean
        Dim pKey As RegistryKey
        Dim result As Boolean = False

        Try
            ' Creates the section key if needed; result becomes True only once SetValue has
            ' returned without an exception.
            pKey = Registry.CurrentUser.CreateSubKey("Software\WELROTRA\" & My.Application.Info.ProductName & "\" & SourceName & "\" & SectionName)
            If pKey IsNot Nothing Then
                pKey.SetValue(KeyName, IsNullOrNothing(NewValue, ""))
                result = True
            End If
        Catch eR As Exception
            objLogger.Write(eR, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            pKey = Nothing
        End Try

        Return result
    End Function


    Private Sub DelWinRegistryKey(SourceName As String, SectionName As String, KeyName As String)
        Dim key As RegistryKey
        Try
            ' Opening with CreateSubKey means deleting from a section that does not exist creates
            ' that empty section; ValueBuffer is not touched, so a value cached earlier stays
            ' visible through GetRegistryValue.
            key = Registry.CurrentUser.CreateSubKey("Software\WELROTRA\" & My.Application.Info.ProductName & "\" & SourceName & "\" & SectionName)
            If key IsNot Nothing Then
                key.DeleteValue(KeyName)
            End If
        Catch eR As Exception
            ' DeleteValue throws when the value is absent; an exception with this exact German
            ' message, compared trimmed and lower-cased, is not logged, and every other exception
            ' is.
            If eR.Message.Trim.ToLower <> "es ist kein wert mit diesem namen vorhanden." Then objLogger.Write(eR, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            key = Nothing
        End Try
    End Sub

    Private Sub DelWinRegistrySection(SourceName As String, SectionName As String)
        Dim key As RegistryKey
        Try
            key = Registry.CurrentUser.CreateSubKey("Software\WELROTRA\" & My.Application.Info.ProductName & "\" & SourceName)
            If key IsNot Nothing Then
                ' Removes the section with all its values and subkeys; a section that does not
                ' exist makes DeleteSubKeyTree throw, which is logged, and cached entries for the
                ' section remain in ValueBuffer.
                key.DeleteSubKeyTree(SectionName)
            End If
        Catch eR As Exception
            objLogger.Write(eR, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            key = Nothing
        End Try
    End Sub

    Private Sub DelWinRegistrySourceArea(SourceName As String)
        Dim key As RegistryKey
        Try
            key = Registry.CurrentUser.CreateSubKey("Software\WELROTRA\" & My.Application.Info.ProductName)
            If key IsNot Nothing Then
                ' Removes a whole source tree, such as User or Template, with every section under
                ' it.
                key.DeleteSubKeyTree(SourceName)
            End If
        Catch eR As Exception
            objLogger.Write(eR, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
            key = Nothing
        End Try
    End Sub

    Private Function RegistryKeyExists(SourceName As String, SectionName As String, KeyName As String) As Boolean
        Dim result As Boolean = False

        Try
            ' A value stored as an empty string counts as missing, and the lookup creates the
            ' section key if it is absent.
            result = Me.GetWinRegistryValue(SourceName, SectionName, KeyName).Length > 0
        Catch
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Finds the Template section describing the same folder as the given user FLDR_ section by
    ''' reading that section's FolderType and FolderName and returning the first Template subsection
    ''' whose two values equal both; returns "" when FolderType is blank or nothing matches.
    ''' </summary>
    Private Function GetTemplateFolderName(FolderName As String) As String
        Dim result As String = String.Empty

        Try
            Dim FolderType As String = Me.GetWinRegistryValue("User", FolderName, "FolderType")
            Dim FolderByNam As String = Me.GetWinRegistryValue("User", FolderName, "FolderName")

            If (FolderType IsNot Nothing) AndAlso (FolderType.Trim.Length > 0) Then
                ' Each call scans the Template subsections with two registry reads per entry, and
                ' GetRegistryValue runs it on every uncached read of an FLDR_ section.
                Dim TempSubs() As String = Me.GetWinRegistrySubSections("Template")
                If (TempSubs IsNot Nothing) AndAlso (TempSubs.Length > 0) Then
                    For i = 0 To TempSubs.GetUpperBound(0)
                        ' FolderType is compared untrimmed here even though only its trimmed form
                        ' was checked for blankness; an empty FolderName matches templates whose
                        ' FolderName is also empty or missing.
                        If Me.GetWinRegistryValue("Template", TempSubs.GetValue(i), "FolderType") = FolderType AndAlso
                            Me.GetWinRegistryValue("Template", TempSubs.GetValue(i), "FolderName") = FolderByNam Then
                            result = TempSubs.GetValue(i)
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
        If result Is Nothing Then result = ""

        'Returnstring
        Return result
    End Function

    Public Delegate Sub AllowedModesChangedEventHandler()
    ''' <summary>
    ''' The handler receives the folder's EntryID and whether that folder is now included.
    ''' </summary>
    Public Delegate Sub FolderWatchChangedEventHandler(Folder_EntryID As String, Included As Boolean)

End Class
