''' <summary>
''' Polls a SQL Server sync-log table on a background thread and passes each new row to a
''' caller-supplied callback. TraceActivity builds the filter query once from the table names, data
''' types and connector settings, stores both callbacks and starts a thread running Watch. On its
''' first pass, Watch takes the newest serial as its starting point. After that, it selects rows
''' whose EventSerial is above the last serial seen, forwards them in order and reports the highest
''' serial to the last-check callback. StopTracing aborts the thread and clears the connection and
''' objDb, so a later TraceActivity on the same instance returns False. The watcher thread and the
''' caller share bolStopping and LastCheckSerial.
''' </summary>
Public Class clsDb_UNI
  Inherits System.Attribute
  Implements IDisposable

#Region "Member variables"

  ''' <summary>
  ''' Source of the connection used by TraceActivity. StopTracing sets it to Nothing, which makes
  ''' TraceActivity return False from then on.
  ''' </summary>
  Private objDb As clsDb_SQL
  Private objConnection As clsSQL_Connection
  Private objDbTracerThread As System.Threading.Thread
  ''' <summary>
  ''' Invoked on the watcher thread, once for each forwarded event row.
  ''' </summary>
  Private CallbackAddress As Outlook_cRMConnector.UNI_DbEvent
  ''' <summary>
  ''' Receives the highest EventSerial seen after every polling pass that has a nonzero serial.
  ''' </summary>
  Private LastCheckAddress As Outlook_cRMConnector.UNI_DbLastCheck

  ''' <summary>
  ''' Quoted, comma-joined lists that are placed directly inside SQL IN (...) clauses. For example,
  ''' {"A","B"} becomes 'A','B'.
  ''' </summary>
  Private strTables As String = String.Empty
  Private WatchTypes As String = String.Empty
  Private strUserQuery As String = String.Empty

  ''' <summary>
  ''' A value of 0 means no starting point is known yet, so Watch first fetches only the newest
  ''' matching row.
  ''' </summary>
  Private LastCheckSerial As Double = 0
  Private SleepMilliSeconds As Integer

  ''' <summary>
  ''' Set by StopTracing and by Watch's abort handler. The polling loop, the reader loop and the
  ''' wait loop all check it.
  ''' </summary>
  Private bolStopping As Boolean = False
  Private bolIsStopped As Boolean = False

#End Region 'Member variables

#Region "Construction / Destruction"

  Friend Sub New(ByRef Connection As clsDb_SQL)
    objDb = Connection
  End Sub

  Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

  ' IDisposable implementieren
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungsanweisungen in Dispose(disposing As Boolean) ein.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' Runs its body once, and the disposing argument does not change what it does. StopTracing
  ''' aborts the watcher and releases the connection and objDb.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      ' StopTracing aborts the thread, also when the caller did not stop it first.
      StopTracing()
      bolIsStopped = True
      objLogger.Write("Db watcher disposed", UNI_Logger.Log.UNILOG_MSGLEVEL.DEBUG_VERBOSE, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
      If Not objConnection Is Nothing Then
        If objConnection.IsConnected Then
          objConnection.DisConnect()
        End If
        objConnection = Nothing
      End If
      If Not objDb Is Nothing Then
        objDb = Nothing
      End If

    End If
    ' Set outside the If, so repeated Dispose calls skip the cleanup.
    disposedValue = True
  End Sub

#End Region

#Region "Public methods"

  ''' <summary>
  ''' Returns True only once the watcher thread has started. It returns False when objDb is Nothing,
  ''' or when an exception occurs, which is logged. Both arrays must be non-null because their
  ''' Length is read. Interval serves as both the initial delay and the minimum pause between polls.
  ''' </summary>
  Function TraceActivity(ByVal TableNames() As String,
                         ByVal DataTypes() As String,
                         ByVal CallbackProcedure As Outlook_cRMConnector.UNI_DbEvent,
                         ByVal LastCheckProcedure As Outlook_cRMConnector.UNI_DbLastCheck,
                         Optional ByVal LastCheck As Double = 0,
                         Optional ByVal Interval As Integer = 500) As Boolean


    Dim bolRet As Boolean = False
    Dim strContactPart As String = String.Empty
    Dim strOtherPart As String = String.Empty

    If Not objDb Is Nothing Then
      Try

        ' Resets both flags so that a newly started Watch loop runs instead of exiting at once.
        bolIsStopped = False

        bolStopping = False
        objConnection = objDb.Get_Connection

        ' Example: {"Contact","Mail"} gives WatchTypes 'Contact','Mail', strContactPart "Contact"
        ' and strOtherPart ", 'Mail'". Substring(2) later strips the leading ", ". If DataTypes is
        ' empty, WatchTypes keeps its previous value.
        If DataTypes.Length > 0 Then
          WatchTypes = "'" & Join(DataTypes, "','") & "'"

          For i As Integer = DataTypes.GetLowerBound(0) To DataTypes.GetUpperBound(0)
            Select Case DataTypes(i)
              Case "Contact"
                strContactPart = DataTypes(i)
              Case Else
                strOtherPart &= ", '" & DataTypes(i) & "'"
            End Select
          Next

        End If

        ' If TableNames is empty, neither strTables nor strUserQuery is rebuilt, and both keep any
        ' earlier value.
        If TableNames.Length > 0 Then
          strTables = "'" & Join(TableNames, "','") & "'"

          Dim strUserName As String = modConnector.objConnector.Current_cRMUser_Name
          ' Doubles single quotes because the name is embedded inside SQL string literals. For
          ' example, O'Neil becomes O''Neil.
          If strUserName IsNot Nothing Then strUserName = strUserName.Replace("'", "''")
          Dim strContactQuery As String = String.Empty
          Dim strOtherQuery As String = String.Empty

          With objConnector.Settings

            ' The contact query is built only when "Contact" was among the data types.
            If WatchTypes.Contains("'Contact'") Then
              strContactQuery = "SELECT l.[SID]
      ,l.[EventSerial]
      ,l.[EventDate]
      ,l.[DataType]
      ,l.[ActionType]
      ,l.[TableName]
      ,l.[SID_TblRec]
      ,l.[Owner]
      ,l.[Last_User]
  FROM [dbo].[" & strTABLE_SYNCLOG & "] l
 WHERE (l.[DataType] = '" & strContactPart & "')
   AND (ROUND(l.[EventSerial], 10, 0) > @LastCheck)"

              'Sofern für den User Abos angelegt sind, werden für alle Tabellen Subquery-Abfragen angehängt (alle Ticks, die vom User abonniert wurden).
              'Sofern ALLE Abos für den User angelegt sind, dann werden ALLE Aktivitäten beobachtet
              If Not .HasAllContactsFolders Then
                ' Limits contact rows to records linked to the user's rows in strTABLE_ABOS,
                ' either directly, through RECID_PERSONEN, or through the joined Table_PERSONEN
                ' column. The AND ( opened here is closed further down.
                strContactQuery &= "
   AND ((l.[SID_TblRec] IN (SELECT a1.[" & strABOS_SID_Firma & "]
                              FROM [dbo].[" & strTABLE_ABOS & "] a1
                             WHERE (a1.[CRMUSERNAME] = '" & strUserName & "')
                            UNION
                            SELECT p.[" & .PERS_SID_Firma & "]
                              FROM [dbo].[" & strTABLE_ABOS & "] a2
                                LEFT JOIN [dbo].[" & .Table_PERSONEN & "] p ON p.[" & .PERS_SID & "] = a2.[RECID_PERSONEN]
                             WHERE (a2.[CRMUSERNAME] = '" & strUserName & "')
                           )
        )
    OR  (l.[SID_TblRec] IN (SELECT a3.[RECID_PERSONEN] FROM [dbo].[" & strTABLE_ABOS & "] a3 WHERE (a3.[CRMUSERNAME] = '" & strUserName & "')))
"
                ' The distribution-list filter is added only when both tables are configured and
                ' GetDistFolderSIDs returns a non-empty list. That list is inserted into IN (...)
                ' as is.
                If objConnector.Settings.Table_VERTEILER.Length > 0 AndAlso objConnector.Settings.Table_zVERTEILER.Length > 0 Then
                  Dim strDistFolderSIDs As String = objConnector.Settings.GetDistFolderSIDs
                  If strDistFolderSIDs.Length > 0 Then
                    strContactQuery &= "
    OR (l.[SID_TblRec] IN (SELECT z1.[" & objConnector.Settings.zVERT_SID_Firma & "]
                             FROM [dbo].[" & objConnector.Settings.Table_zVERTEILER & "] z1
                            WHERE (z1.[" & objConnector.Settings.zVERT_RECID_Vert & "] IN (" & strDistFolderSIDs & "))
                          )
       )
    OR (l.[SID_TblRec] IN (SELECT z2.[" & objConnector.Settings.zVERT_SID_Pers & "]
                             FROM [dbo].[" & objConnector.Settings.Table_zVERTEILER & "] z2
                            WHERE (z2.[" & objConnector.Settings.zVERT_RECID_Vert & "] IN (" & strDistFolderSIDs & "))
                          )
       )"
                  End If
                End If

                ' Closes the subscription filter. Rows with ActionType 3, 6 or 7 pass whatever the
                ' subscriptions are.
                strContactQuery &= "
    OR  (l.[ActionType] IN (3, 6, 7))
       )"

              End If

            End If

            ' Needs at least one non-Contact data type, and Table_KOMMUNIKATION must be among the
            ' traced tables.
            If strOtherPart.Length > 0 AndAlso strTables.Contains("'" & .Table_KOMMUNIKATION & "'") Then

              strOtherQuery = "SELECT l.[SID]
      ,l.[EventSerial]
      ,l.[EventDate]
      ,l.[DataType]
      ,l.[ActionType]
      ,l.[TableName]
      ,l.[SID_TblRec]
      ,l.[Owner]
      ,l.[Last_User]
  FROM [dbo].[" & strTABLE_SYNCLOG & "] l
   LEFT JOIN [dbo].[" & .Table_KOMMUNIKATION & "] a ON a.[" & .KOMM_SID & "] = l.[SID_TblRec]
 WHERE (l.[TableName] = '" & .Table_KOMMUNIKATION & "')
   AND (l.[DataType] IN (" & strOtherPart.Substring(2) & "))
   AND (ROUND(l.[EventSerial], 10, 0) > @LastCheck)"

            End If

            ' Both SELECTs return the same nine columns in the same order, which UNION requires.
            If strContactQuery.Length > 0 AndAlso strOtherQuery.Length > 0 Then
              strUserQuery = strContactQuery & vbNewLine & "UNION" & vbNewLine & strOtherQuery
            ElseIf strContactQuery.Length > 0 Then
              strUserQuery = strContactQuery
            ElseIf strOtherQuery.Length > 0 Then
              strUserQuery = strOtherQuery
            End If

            If strUserQuery.Length > 0 Then
              ' Appended once to the whole statement, so callbacks receive events in ascending
              ' serial order and LastCheckSerial ends up at the largest value.
              strUserQuery &= vbNewLine & " ORDER BY l.[EventSerial] ASC"
            End If

          End With

        End If

        LastCheckSerial = LastCheck
        SleepMilliSeconds = Interval
        ' Zero or negative intervals fall back to 500 ms.
        If SleepMilliSeconds <= 0 Then SleepMilliSeconds = 500

        CallbackAddress = CallbackProcedure
        LastCheckAddress = LastCheckProcedure


        ' A background thread, so it does not keep the process alive. It runs at BelowNormal
        ' priority in a single-threaded apartment.
        objDbTracerThread = New System.Threading.Thread(AddressOf Watch)
        objDbTracerThread.SetApartmentState(Threading.ApartmentState.STA)
        objDbTracerThread.Priority = Threading.ThreadPriority.BelowNormal
        objDbTracerThread.IsBackground = True
        objDbTracerThread.Start()

        bolRet = True

      Catch ex As Exception
        objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
      End Try
    End If

    Return bolRet
  End Function

  ''' <summary>
  ''' Repeats Abort followed by a Join of up to one second until the thread reports Aborted, Stopped
  ''' or Unstarted. It then disconnects and clears objConnection and objDb, so this instance cannot
  ''' start tracing again.
  ''' </summary>
  Sub StopTracing()

    If Not objDbTracerThread Is Nothing Then
      While (objDbTracerThread.ThreadState And Threading.ThreadState.Aborted) = 0 AndAlso
            (objDbTracerThread.ThreadState And Threading.ThreadState.Stopped) = 0 AndAlso
            (objDbTracerThread.ThreadState And Threading.ThreadState.Unstarted) = 0

        bolStopping = True
        objDbTracerThread.Priority = Threading.ThreadPriority.Normal
        objDbTracerThread.Abort()
        objDbTracerThread.Join(1000)

      End While

      objDbTracerThread = Nothing
    End If

    objLogger.Write("Db watcher terminated", UNI_Logger.Log.UNILOG_MSGLEVEL.DEBUG_VERBOSE, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

    If Not objConnection Is Nothing Then
      If objConnection.IsConnected Then
        objConnection.DisConnect()
      End If
      objConnection = Nothing
    End If
    objDb = Nothing

    bolIsStopped = True

  End Sub

#End Region

#Region "Private methods"

  ''' <summary>
  ''' Body of the watcher thread. Each pass connects, queries, forwards rows, reports the serial,
  ''' disconnects and waits. Nothing runs if no event callback was given.
  ''' </summary>
  Private Sub Watch()

    Dim cmdWatch As System.Data.SqlClient.SqlCommand
    Dim srReader As System.Data.SqlClient.SqlDataReader = Nothing

    bolStopping = False

    Threading.Thread.Sleep(SleepMilliSeconds)

    If Not CallbackAddress Is Nothing Then

      While bolStopping = False

        cmdWatch = New System.Data.SqlClient.SqlCommand
        srReader = Nothing
        Dim bolExecuteScalar As Boolean = False

        Try
          'Pausengenerierung
          Threading.Thread.Sleep(100)

          'PROTECTION FOR vs 2019, cRM32
          App_DoEvents()

          If objConnection.Connect Then

            With cmdWatch
              .Connection = objConnection.Connection
              ' A timeout of 0 lets the SqlCommand wait indefinitely.
              .CommandTimeout = 0
              .CommandType = CommandType.Text
              ' First pass: this query takes only the newest matching row to set LastCheckSerial,
              ' and nothing is forwarded. If no row matches, the serial stays 0 and this query
              ' runs again on the next pass.
              If LastCheckSerial = 0 Then
                .CommandText = "SELECT TOP 1 [SID]
     , [EventSerial]
     , [EventDate]
     , [DataType]
     , [ActionType]
     , [TableName]
     , [SID_TblRec]
     , [Owner]
     , [Last_User]
  FROM [dbo].[" & strTABLE_SYNCLOG & "]
 WHERE ([TableName] IN (" & strTables & "))
   AND ([DataType] IN (" & WatchTypes & "))
ORDER BY [EventSerial] DESC" 'filtern nach den Tabellennamen.

                bolExecuteScalar = True
              Else
                ' Formats the serial with ten decimals and turns a decimal comma into a point. For
                ' example, 12345,5 becomes 12345.5000000000. This matches ROUND(EventSerial, 10,
                ' 0) in the query.
                .CommandText = strUserQuery.Replace("@LastCheck", LastCheckSerial.ToString("#0.0000000000").Replace(",", "."))
                objLogger.Write(.CommandText, UNI_Logger.Log.UNILOG_MSGLEVEL.DEBUG_VERBOSE, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
              End If

              If bolStopping = False Then
                Try
                  .Prepare()
                  ' If this fails, the reader stays Nothing and the pass goes straight on to the
                  ' last-check callback and disconnecting.
                  srReader = .ExecuteReader(CommandBehavior.SingleResult)
                Catch ex As Exception
                  objLogger.Write(ex, "Error while reading Db events (SQL = " & strUserQuery.Replace("@LastCheck", LastCheckSerial.ToString("#0.0000000000").Replace(",", ".")) & ")", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try
              End If

            End With

            If Not srReader Is Nothing Then
              With srReader
                If .HasRows Then
                  While .Read AndAlso bolStopping = False
                    Dim objEventInfo As New Outlook_cRMConnector.Events.clsEventInfo
                    Try
                      objEventInfo.Source = Outlook_cRMConnector.Events.EventSource.cRM
                      ' Column indexes follow the select list: 0 SID, 1 EventSerial, 2 EventDate,
                      ' 3 DataType, 4 ActionType, 5 TableName, 6 SID_TblRec and 7 Owner.
                      objEventInfo.DataTypeName = .Item(3).ToString
                      objEventInfo.ActionType = .Item(4)
                      objEventInfo.TableName = .Item(5).ToString
                      objEventInfo.GUID = .Item(6)
                      objEventInfo.OwnerName = IsNullOrNothing(.Item(7).ToString, String.Empty)

                      ' Updated for each row, so after the loop the serial is the value from the
                      ' last row read.
                      LastCheckSerial = .Item(1)

                      objLogger.Write("Db-Event found: " & .Item(0).ToString & "," & .Item(1).ToString & "," & .Item(2).ToString & "," & .Item(3).ToString & "," & .Item(4).ToString & "," & .Item(5).ToString & "," & .Item(6).ToString & "," & .Item(7).ToString, UNI_Logger.Log.UNILOG_MSGLEVEL.DEBUG_VERBOSE, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                    Catch ex As Exception
                      objLogger.Write(ex, "Failed to read Db event.", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try

                    ' Rows from the first-pass query only set the starting serial and are not
                    ' forwarded.
                    If bolExecuteScalar = False Then
                      Try
                        CallbackAddress.Invoke(objEventInfo)
                      Catch ex As Exception
                        objLogger.Write(ex, "Error on signalizing a Db event.", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                      End Try
                    End If

                  End While
                End If

                .Close()
              End With
            End If

            ' Invoked on every pass with a nonzero serial, even when no new rows arrived.
            If LastCheckSerial <> 0 AndAlso Not LastCheckAddress Is Nothing Then
              Try
                LastCheckAddress.Invoke(LastCheckSerial)
              Catch ex As Exception
                objLogger.Write(ex, "Failed to save current timestamp.", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
              End Try
            End If

            Try
              objConnection.DisConnect()
            Catch
            End Try

          Else
            objLogger.Write("Db connection failed", UNI_Logger.Log.UNILOG_MSGLEVEL.ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
          End If

        Catch tae As Threading.ThreadAbortException
          ' An abort from StopTracing ends the polling loop.
          bolStopping = True
          Exit While
        Catch sex As System.Data.SqlClient.SqlException
          objLogger.Write(sex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Catch ex As Exception
          ' Two specific localized messages about connection or reader state are not logged, but
          ' every other exception is.
          If Not ex.Message.StartsWith("ExecuteReader erfordert eine geöffnete und verfügbare Verbindung.") AndAlso
             Not ex.Message.StartsWith("Diesem Befehl ist bereits ein geöffneter DataReader zugeordnet, der zuerst geschlossen werden muss") Then
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
          End If
        Finally
          GC.Collect()

          ' Waits in 2-second steps until stopping is requested or at least SleepMilliSeconds have
          ' passed. For example, an interval of 5000 gives three sleeps (6000 ms), and 500 gives
          ' one sleep (2000 ms).
          If bolStopping = False Then
            Dim i As Integer = 0
            Do
              System.Threading.Thread.Sleep(2000)
              i += 2000
            Loop Until bolStopping = True OrElse i >= SleepMilliSeconds
          End If

        End Try

      End While

    End If

  End Sub

#End Region

End Class
