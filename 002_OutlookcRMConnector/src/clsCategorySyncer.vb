''' <summary>
''' Maps categories between Outlook and cRM in a single constructor call, using the table
''' GetcRMCategories returns for the given category type: row 0 holds cRM IDs and row 1 the matching
''' names. Direction 1 takes Outlook category names and Direction 2 takes cRM IDs. Both collect
''' every table entry that matches, putting IDs into cRMCategories_new and names into
''' OLCategories_new, joined by separator and space. Inputs with no table match are dropped. Any
''' other direction, or an empty table, only writes a log entry and leaves both outputs at their
''' start values.
''' </summary>
Public Class clsCategorySyncer
  Public OLCategories_new As String = String.Empty
  Public cRMCategories_new() As String = Nothing

  Public Sub New(OLCategories As String, cRMCategorySIDs() As String,
                 Direction As Int32, Optional Type As Int32 = CategoryType.Contact, Optional WithDefaultCategory As Boolean = False)
    Dim int_Assignments As Int32 = 0
    Dim arrCategories As String(,) = GetcRMCategories(Type)

    objLogger.Write("Outlook-Kategorien: " & OLCategories,
                    UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO,
                    System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

    If WithDefaultCategory Then
      OLCategories_new = "cRM"
    End If

    If Not arrCategories Is Nothing AndAlso arrCategories.Length > 0 Then
      'cRM-Kategorien in LOG schreiben
      If objLogger.LogLevel >= UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO Then
        Dim strLogCategories As String = String.Empty
        For idx As Int32 = arrCategories.GetLowerBound(1) To arrCategories.GetUpperBound(1)
          strLogCategories &= strListSep & arrCategories(1, idx)
        Next
        objLogger.Write("cRM-Kategorien: " & strLogCategories,
                        UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO,
                        System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                        System.Reflection.MethodBase.GetCurrentMethod().Name,
                        System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
      End If

      Select Case Direction
        Case 1 'OL->cRM, Kategorien nach cRM
          If OLCategories.Length > 0 Then
            ' Replacing separator-plus-space first lets both spaced and unspaced lists split into
            ' bare names, because the match below compares names exactly.
            For Each Category As String In OLCategories.Replace(strListSep & " ", strListSep).Split(strListSep)
              If Category.ToUpper <> "CRM" Then
                For int_i As Int32 = arrCategories.GetLowerBound(1) To arrCategories.GetUpperBound(1)
                  If arrCategories(1, int_i) = Category Then
                    If int_Assignments = 0 Then
                      ' The array grows by one slot per match, and the first match allocates it
                      ' because it starts as Nothing. Example: the Outlook list cRM, A, X, where
                      ' only A is in the table with ID 7, gives cRMCategories_new = {7} and
                      ' OLCategories_new = "A". With the default category, OLCategories_new is
                      ' "cRM" followed by separator, space and "A".
                      ReDim cRMCategories_new(int_Assignments)
                    Else
                      ReDim Preserve cRMCategories_new(int_Assignments)
                    End If
                    cRMCategories_new(int_Assignments) = arrCategories(0, int_i)
                    OLCategories_new &= strListSep & " " & arrCategories(1, int_i)
                    int_Assignments += 1
                    Exit For
                  End If
                Next
              End If
            Next

            ' Every appended name carries a separator-and-space prefix, so the first one is cut
            ' off here. With the default category the string starts with "cRM" and is left
            ' unchanged.
            If OLCategories_new.StartsWith(strListSep & " ") Then
              OLCategories_new = OLCategories_new.Substring(2)
            End If
          End If
        Case 2 'cRM->OL, Kategorien nach OL
          If Not cRMCategorySIDs Is Nothing AndAlso cRMCategorySIDs.Length > 0 Then
            For int_cRM As Int32 = cRMCategorySIDs.GetLowerBound(0) To cRMCategorySIDs.GetUpperBound(0)
              For int_i As Int32 = arrCategories.GetLowerBound(1) To arrCategories.GetUpperBound(1)
                ' IDs are compared exactly, and an ID listed twice in cRMCategorySIDs is added
                ' twice to both outputs.
                If arrCategories(0, int_i) = cRMCategorySIDs(int_cRM) Then
                  If int_Assignments = 0 Then
                    ReDim cRMCategories_new(int_Assignments)
                  Else
                    ReDim Preserve cRMCategories_new(int_Assignments)
                  End If
                  cRMCategories_new(int_Assignments) = arrCategories(0, int_i)
                  OLCategories_new &= strListSep & " " & arrCategories(1, int_i)
                  int_Assignments += 1
                  Exit For
                End If
              Next
            Next

            If OLCategories_new.StartsWith(strListSep & " ") Then
              OLCategories_new = OLCategories_new.Substring(2)
            End If
          End If
        Case Else
          objLogger.Write("Unknown sync direction: " & Direction.ToString,
                          UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERR,
                          System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                          System.Reflection.MethodBase.GetCurrentMethod().Name,
                          System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
      End Select
    Else
      'no categories in cRM
      Dim strType As String = String.Empty
      ' Type only picks the word used in the warning, and an unlisted type leaves it empty.
      Select Case Type
        Case CategoryType.Mail
          strType = "mail"
        Case CategoryType.Appointment
          strType = "appointment"
        Case CategoryType.Task
          strType = "task"
        Case CategoryType.Contact
          strType = "contact"
      End Select
      objLogger.Write("No " & strType & " categories found in cRM",
                      UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_WARN,
                      System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                      System.Reflection.MethodBase.GetCurrentMethod().Name,
                      System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
    End If 'Not arrCategories Is Nothing AndAlso arrCategories.Length > 0
  End Sub
End Class
