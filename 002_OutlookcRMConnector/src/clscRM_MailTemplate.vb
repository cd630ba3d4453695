''' <summary>
''' Holds one mail template and converts it to and from a text file made of "ML_"-prefixed key/value
''' entries, which Save writes and Load reads back. Load resets every field, reads the file and
''' fills the public fields. It also sets three private error flags. IsValid later turns those
''' flags, together with checks on version, encryption and body, into a yes/no answer and the
''' ValidationErrors text. Callers should therefore call Load (or fill the fields) before reading
''' IsValid, and read ValidationErrors only after IsValid.
''' </summary>
Public Class clscRM_MailTemplate

    Public Enum cRMMailTemplate_ReceiverMode
        SingleReceiver = 0
        MultipleReceivers = 1
        BCCReceivers = 2
    End Enum

    Public Enum cRMMailTemplate_BodyFormat
        Text = 0
        HTML = 1
    End Enum

    Public TemplatePath As String = String.Empty
    Public Version As String = String.Empty
    Public Description As String = String.Empty
    ''' <summary>
    ''' Stays Nothing until the first existing attachment is loaded; AttachmentCount always equals
    ''' its length, so check the count before indexing.
    ''' </summary>
    Public Attachments() As String
    Public AttachmentCount As Integer = 0
    Public Sender As String = String.Empty
    Public Receiver As String = String.Empty
    Public ReceiverField1 As String = String.Empty
    Public ReceiverField2 As String = String.Empty
    Public ReceiverField3 As String = String.Empty
    Public Receiver_CC As String = String.Empty
    Public Subject As String = String.Empty
    Public Body As String = String.Empty
    Public EncryptPW As String = String.Empty
    Public Encrypt As Boolean = False
    Public ConvertUmlauts As Boolean = False
    Public ReceiverMode As cRMMailTemplate_ReceiverMode = cRMMailTemplate_ReceiverMode.SingleReceiver
    Public BodyFormat As cRMMailTemplate_BodyFormat = cRMMailTemplate_BodyFormat.Text

    ''' <summary>
    ''' Rebuilt from scratch on every read of IsValid; entries after the first are prefixed with a
    ''' line break.
    ''' </summary>
    Public ValidationErrors As String = String.Empty
    ''' <summary>
    ''' These three flags are set only by Load and read only by IsValid, which is how Load reports
    ''' problems that don't change its return value.
    ''' </summary>
    Private bolOptionError As Boolean = False
    Private bolAttachmentError As Boolean = False
    Private bolOtherError As Boolean = False

    ''' <summary>
    ''' Returns True whenever the file has content and parsing raises no exception; missing
    ''' attachments and empty options are only flagged for IsValid. An empty file is logged and
    ''' returns False.
    ''' </summary>
    Public Function Load(ByVal FilePath As String) As Boolean
        Dim bolSuccess As Boolean = False
        Dim bolError As Boolean = False
        Dim strTemp As String = String.Empty
        Dim arrLines() As String
        Dim arrOptions() As String
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        ' Every field is reset first so that loading a second template into the same object
        ' carries nothing over from the first.
        Me.TemplatePath = FilePath
        Me.AttachmentCount = 0
        Me.Attachments = Nothing
        Me.Version = String.Empty
        Me.Description = String.Empty
        Me.Sender = String.Empty
        Me.Receiver = String.Empty
        Me.ReceiverField1 = String.Empty
        Me.ReceiverField2 = String.Empty
        Me.ReceiverField3 = String.Empty
        Me.Receiver_CC = String.Empty
        Me.Subject = String.Empty
        Me.Body = String.Empty
        Me.EncryptPW = String.Empty
        Me.Encrypt = False
        Me.ConvertUmlauts = False
        Me.ReceiverMode = cRMMailTemplate_ReceiverMode.SingleReceiver
        Me.BodyFormat = cRMMailTemplate_BodyFormat.Text
        Me.bolOptionError = False
        Me.bolAttachmentError = False
        Me.bolOtherError = False
        Try
            ' Uses the system default ANSI code page, matching Save.
            strTemp = My.Computer.FileSystem.ReadAllText(Me.TemplatePath, System.Text.Encoding.Default).Trim
            If strTemp.Length > 0 Then
                ' Splitting on line break plus "ML_" strips that prefix from every entry but the
                ' first. This is why the version check also accepts "ML_VERSION:", which is the
                ' first line Save writes. An entry may span several lines, which the mail body
                ' relies on.
                arrLines = Split(strTemp, vbCrLf & "ML_")
                For i = arrLines.GetLowerBound(0) To arrLines.GetUpperBound(0)
                    If arrLines(i).ToUpper.StartsWith("ML_VERSION:") Or arrLines(i).ToUpper.StartsWith("VERSION:") Then
                        Me.Version = Me.GetValuePart(arrLines(i), "VERSION:")
                    ElseIf arrLines(i).ToUpper.StartsWith("DESCRIPT:") Then
                        Me.Description = Me.GetValuePart(arrLines(i), "DESCRIPT:")
                    ElseIf arrLines(i).ToUpper.StartsWith("OPT:") Then
                        ' Save writes options as "OPTCO:T;;OPTPW:x;;OPTUM:F;;OPTRT:0;;". Splitting
                        ' on ";" therefore yields empty items between options, and these match no
                        ' key and are skipped.
                        strTemp = Me.GetValuePart(arrLines(i), "OPT:")
                        If strTemp.Length > 0 Then
                            arrOptions = Split(strTemp, ";")
                            For j = arrOptions.GetLowerBound(0) To arrOptions.GetUpperBound(0)
                                If arrOptions(j).ToUpper.StartsWith("OPTCO:") Then
                                    ' Takes only the single character after the key; "T" or "t"
                                    ' means True. A bare "OPTCO:" has no such character, so the
                                    ' exception goes to the outer Catch and sets bolOtherError.
                                    Me.Encrypt = (arrOptions(j).Substring(6, 1).Trim.ToUpper = "T")
                                ElseIf arrOptions(j).ToUpper.StartsWith("OPTPW:") Then
                                    ' The password is cut from the whole option string rather than
                                    ' from the split item, so it may contain ";". For
                                    ' "OPTPW:a;b;;OPTUM:T;;" the text after the key is
                                    ' "a;b;;OPTUM:T;;"; ";;OPT" is found at index 3, giving "a;b".
                                    ' The leftover item "b" matches no key.
                                    Me.EncryptPW = strTemp.Substring(strTemp.IndexOf("OPTPW:", StringComparison.OrdinalIgnoreCase) + 6)
                                    k = Me.EncryptPW.IndexOf(";;OPT", StringComparison.OrdinalIgnoreCase)
                                    If k > -1 Then
                                        Me.EncryptPW = Me.EncryptPW.Substring(0, k)
                                    End If
                                ElseIf arrOptions(j).ToUpper.StartsWith("OPTUM:") Then
                                    Me.ConvertUmlauts = (arrOptions(j).Substring(6, 1).Trim.ToUpper = "T")
                                ElseIf arrOptions(j).ToUpper.StartsWith("OPTRT:") Then
                                    ' The number is converted straight to the enum without a range
                                    ' check; non-numeric text throws, which ends parsing of the
                                    ' remaining entries and sets bolOtherError.
                                    Me.ReceiverMode = CInt(arrOptions(j).Substring(6).Trim)
                                End If
                            Next j
                        Else
                            ' An OPT entry with no value counts as an option error but parsing
                            ' continues.
                            bolOptionError = True
                            objLogger.Write("Die Optionen der Mail-Vorlage '" & Me.TemplatePath & "' sind fehlerhaft!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                        End If
                    ElseIf arrLines(i).ToUpper.StartsWith("FROM:") Then
                        Me.Sender = Me.GetValuePart(arrLines(i), "FROM:")
                    ElseIf arrLines(i).ToUpper.StartsWith("TO:") Then
                        Me.Receiver = Me.GetValuePart(arrLines(i), "TO:")
                    ElseIf arrLines(i).ToUpper.StartsWith("EMAIL_1:") Then
                        Me.ReceiverField1 = Me.GetValuePart(arrLines(i), "EMAIL_1:")
                    ElseIf arrLines(i).ToUpper.StartsWith("EMAIL_2:") Then
                        Me.ReceiverField2 = Me.GetValuePart(arrLines(i), "EMAIL_2:")
                    ElseIf arrLines(i).ToUpper.StartsWith("EMAIL_3:") Then
                        Me.ReceiverField3 = Me.GetValuePart(arrLines(i), "EMAIL_3:")
                    ElseIf arrLines(i).ToUpper.StartsWith("EMAIL_CC:") Then
                        Me.Receiver_CC = Me.GetValuePart(arrLines(i), "EMAIL_CC:")
                    ElseIf arrLines(i).ToUpper.StartsWith("SUBJECT:") Then
                        Me.Subject = Me.GetValuePart(arrLines(i), "SUBJECT:")
                    ElseIf arrLines(i).ToUpper.StartsWith("FILEATT:") Then
                        strTemp = Me.GetValuePart(arrLines(i), "FILEATT:")
                        If strTemp.Length > 0 Then
                            ' Only attachment files that exist are kept; the array grows by one
                            ' slot per file, and a missing file is logged and flagged without
                            ' stopping the load.
                            If My.Computer.FileSystem.FileExists(strTemp) Then
                                If Me.AttachmentCount = 0 Then
                                    ReDim Me.Attachments(Me.AttachmentCount)
                                Else
                                    ReDim Preserve Me.Attachments(Me.AttachmentCount)
                                End If
                                Me.Attachments(Me.AttachmentCount) = strTemp
                                Me.AttachmentCount += 1
                            Else
                                bolAttachmentError = True
                                objLogger.Write("Der Dateianhang '" & strTemp & "' in der Mail-Vorlage '" & Me.TemplatePath & "' existiert nicht!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                            End If
                        End If
                    ElseIf arrLines(i).ToUpper.StartsWith("MAILTXT:") Then
                        Me.Body = Me.GetValuePart(arrLines(i), "MAILTXT:")
                        ' The body begins on the line after the key, so one leading line break is
                        ' dropped.
                        If Me.Body.StartsWith(vbCrLf) Then
                            Me.Body = Me.Body.Substring(2)
                        End If
                        ' The case-sensitive doctype prefix is the only test for HTML; anything
                        ' else is treated as plain text.
                        If Me.Body.StartsWith("<!DOCTYPE HTML") Then
                            Me.BodyFormat = cRMMailTemplate_BodyFormat.HTML
                        Else
                            Me.BodyFormat = cRMMailTemplate_BodyFormat.Text
                        End If
                    End If
                Next i
                bolSuccess = Not (bolError)
            Else
                objLogger.Write("Die Mail-Vorlage '" & Me.TemplatePath & "' enthält keine Definition!", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        Catch ex As Exception
            ' Any exception while reading or parsing leaves the fields parsed so far in place and
            ' makes IsValid fail.
            Me.bolOtherError = True
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
        Return bolSuccess
    End Function

    ''' <summary>
    ''' Rewrites the whole file in the format Load reads, overwriting rather than appending. It
    ''' needs a non-blank TemplatePath and returns False with a log entry otherwise or when writing
    ''' fails.
    ''' </summary>
    Public Function Save() As Boolean
        Dim bolSuccess As Boolean = False
        Dim strTemp As String = String.Empty
        Dim i As Integer = 0
        If Me.TemplatePath.Trim.Length > 0 Then
            Try
                ' The version line must come first: it is the only entry Load recognises with its
                ' "ML_" prefix still attached. Each option is ended with ";;" so that Load can
                ' find where the password stops.
                strTemp = "ML_VERSION: " & Me.Version & vbCrLf & _
                          "ML_DESCRIPT: " & Me.Description & vbCrLf & _
                          "ML_OPT: OPTCO:" & IIf(Me.Encrypt, "T", "F") & ";;" & _
                                "OPTPW:" & Me.EncryptPW & ";;" & _
                                "OPTUM:" & IIf(Me.ConvertUmlauts, "T", "F") & ";;" & _
                                "OPTRT:" & CInt(Me.ReceiverMode).ToString & ";;" & vbCrLf & _
                          "ML_FROM: " & Me.Sender & vbCrLf & _
                          "ML_TO: " & Me.Receiver & vbCrLf & _
                          "ML_EMAIL_1: " & Me.ReceiverField1 & vbCrLf & _
                          "ML_EMAIL_2: " & Me.ReceiverField2 & vbCrLf & _
                          "ML_EMAIL_3: " & Me.ReceiverField3 & vbCrLf & _
                          "ML_EMAIL_CC: " & Me.Receiver_CC & vbCrLf & _
                          "ML_SUBJECT: " & Me.Subject & vbCrLf
                ' The count guard matters because Attachments is Nothing when no attachment
                ' exists; each attachment becomes its own FILEATT entry.
                If Me.AttachmentCount > 0 Then
                    For i = Me.Attachments.GetLowerBound(0) To Me.Attachments.GetUpperBound(0)
                        strTemp = strTemp & "ML_FILEATT: " & Me.Attachments(i) & vbCrLf
                    Next i
                End If
                ' The body is written last and on its own lines after the key, so it can hold
                ' several lines and Load takes everything up to the next "ML_" entry.
                strTemp = strTemp & "ML_MAILTXT:" & vbCrLf & _
                                    Me.Body & vbCrLf & _
                                    vbCrLf
                My.Computer.FileSystem.WriteAllText(Me.TemplatePath, strTemp, False, System.Text.Encoding.Default)
                bolSuccess = True
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End Try
        Else
            objLogger.Write("Kein Speicherort in 'TemplatePath' angegeben", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End If
        Return bolSuccess
    End Function

    ''' <summary>
    ''' Reading this property has a side effect: it rewrites ValidationErrors. All checks run, so
    ''' every failing reason is collected rather than stopping at the first.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Dim bolError As Boolean = False
            Me.ValidationErrors = ""
            ' Only the exact string "7.000" passes; an empty version from a file without a version
            ' entry fails here.
            If Me.Version <> "7.000" Then
                bolError = True
                Me.ValidationErrors = "clscRM_MailTemplate.IsValid, Fehler: Die Version '" & Me.Version & "' der Mail-Vorlage '" & Me.TemplatePath & "' wird z.Zt. nicht unterstützt (erforderlich ist Version 7.000)!"
            End If
            ' Any template with encryption switched on is rejected outright, whatever password it
            ' carries.
            If Me.Encrypt Then
                bolError = True
                Me.ValidationErrors &= vbCrLf & "clscRM_MailTemplate.IsValid, Fehler: Die Mail-Vorlage '" & Me.TemplatePath & "' erfordert Verschlüsselung - dies wird z.Zt. nicht unterstützt!"
            End If
            If Me.Body.Length = 0 Then
                bolError = True
                Me.ValidationErrors &= vbCrLf & "clscRM_MailTemplate.IsValid, Fehler: Die Mail-Vorlage '" & Me.TemplatePath & "' enthält keinen Mail-Text!"
            End If
            If Me.bolOptionError Then
                bolError = True
                Me.ValidationErrors &= vbCrLf & "clscRM_MailTemplate.IsValid, Fehler: Die Mail-Vorlage '" & Me.TemplatePath & "' enthält ungültige Optionen!"
            End If
            If Me.bolAttachmentError Then
                bolError = True
                Me.ValidationErrors &= vbCrLf & "clscRM_MailTemplate.IsValid, Fehler: Die Mail-Vorlage '" & Me.TemplatePath & "' enthält nicht existierende Anhänge!"
            End If
            If Me.bolOtherError Then
                bolError = True
                Me.ValidationErrors &= vbCrLf & "clscRM_MailTemplate.IsValid, Fehler: Beim Laden der Mail-Vorlage '" & Me.TemplatePath & "' sind unbehandelte Fehler aufgetreten!"
            End If
            Return Not (bolError)
        End Get
    End Property

    ''' <summary>
    ''' Splits the entry on the key, ignoring case, and returns element 1 trimmed, i.e. the text
    ''' after the key up to any second occurrence of it. If the key is absent, element 1 doesn't
    ''' exist; the exception is logged and an empty string is returned.
    ''' </summary>
    Private Function GetValuePart(ByVal Entry As String, ByVal Separator As String) As String
        Dim strTemp As String = String.Empty
        Try
            strTemp = Split(Entry, Separator, , CompareMethod.Text)(1).Trim
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        End Try
        Return strTemp
    End Function

End Class
