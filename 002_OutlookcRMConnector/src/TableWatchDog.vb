' Polls one SQL Server table on a fixed interval and calls a callback whenever rows carry a
' timestamp newer than the last successful check. The constructor only stores settings; Watch
' opens the connection and then runs the loop on the calling thread until that thread is aborted.
' It then closes and disposes the connection and command. Each pass counts rows whose watched
' field is later than LastCheckTime. It moves LastCheckTime forward and invokes the callback with
' the table and key name when the count is above zero. Database and other errors are logged and
' the loop keeps going.
Imports System.Data.SqlClient
Imports Outlook_cRMConnector.modStandard
Imports UNI_Logger

Public Class TableWatchDog
  Private objDb As clsDb_SQL = Nothing
  Private objConnection As clsSQL_Connection
  Private WatchTable As String
  Private WatchField As String
  Private LastCheckTime As Date
  Private WatchDogName As String
  Private SleepMilliSeconds As Integer
  Private CallbackAddress As SQL_TableEvent
  Private intCommandTimeOut As Integer = 0


  Public Sub New(ByVal ConnectionString As String,
                 ByVal TableName As String,
                 ByVal TimeStampField As String,
                 ByVal LastCheck As Date,
                 ByVal KeyName As String,
                 ByVal Interval As Integer,
                 ByVal CallbackProcedure As SQL_TableEvent,
                 ByVal CommandTimeOut As Integer
                 )
    objConnection = New clsSQL_Connection(ConnectionString)
    WatchTable = TableName
    WatchField = TimeStampField
    LastCheckTime = LastCheck
    WatchDogName = KeyName
    SleepMilliSeconds = Interval
    ' A zero or negative interval falls back to 500 ms, so an Interval of 0 still waits half a
    ' second between passes.
    If (SleepMilliSeconds <= 0) Then SleepMilliSeconds = 500
    CallbackAddress = CallbackProcedure
    intCommandTimeOut = CommandTimeOut
  End Sub
  Public Sub Watch()
    Dim objCommand As New SqlClient.SqlCommand
    Dim TestResult As Boolean = False
    Dim ThreadAborted As Boolean = False

    If objConnection.Connect() Then
      With objCommand
        .Connection = objConnection.Connection
        .CommandTimeout = Me.intCommandTimeOut
        .CommandType = CommandType.Text
      End With


      Try
      System.Threading.Thread.Sleep(SleepMilliSeconds)

      ' Only a ThreadAbortException leaves this loop; every other exception is logged inside and
      ' the next pass runs.
      While True
        TestResult = False

        Dim objReader As SqlClient.SqlDataReader = Nothing
        Dim dtCheckTime As Date

        System.Threading.Thread.Sleep(100)

        modConnector.App_DoEvents()
        Try
          ''''''''''''''''''''''''''''''''''
          '' TEST FOR CHANGES
          With objCommand
            ' Any "]" in the names is doubled so they stay inside the bracketed identifier, for
            ' example a table named a]b becomes [a]]b].
            .CommandText = "SELECT COUNT(*) AS Records" & vbNewLine & _
                           "  FROM [dbo].[" & Replace(WatchTable, "]", "]]") & "]" & vbNewLine & _
                           " WHERE ([" & Replace(Me.WatchField, "]", "]]") & "] > " & objDb.GetSQLDate(Me.LastCheckTime, True) & ")"

            ' The time is taken before the query runs, so a row stamped while the query executes
            ' is still later than the new LastCheckTime and is found on the next pass.
            dtCheckTime = Now()
            .Prepare()
            objReader = .ExecuteReader(CommandBehavior.SingleRow)
          End With

          ''''''''''''''''''''''''''''''''''
          '' UPDATE LIST
          If Not (objReader Is Nothing) Then
            With objReader
              If .Read Then
                TestResult = CInt(.Item(0)) > 0
              End If
              .Close()
            End With
            objReader = Nothing
            ' This is only reached when the query returned a reader, so a failed pass keeps the
            ' old LastCheckTime and the next pass checks the same window again.
            Me.LastCheckTime = dtCheckTime

            If TestResult = True And CallbackAddress IsNot Nothing Then
              CallbackAddress.Invoke(Me.WatchTable, Me.WatchDogName)
            End If
          End If
        Catch oThread As Threading.ThreadAbortException
          ThreadAborted = True
          ' ResetAbort cancels the pending abort so execution continues past the loop to the
          ' disconnect and dispose steps.
          Threading.Thread.ResetAbort()
          Exit While
        Catch ex As SqlException
          modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Catch ex As Exception
          modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
        Finally
          If Not (objReader Is Nothing) Then
            If Not objReader.IsClosed Then objReader.Close()
            objReader = Nothing
          End If
        End Try
        ''''''''''''''''''''''
        '' Wait for next test
        If Not ThreadAborted Then
          System.Threading.Thread.Sleep(SleepMilliSeconds)
        End If
      End While
      Catch oThread As Threading.ThreadAbortException
        ' An abort that lands in a wait outside the inner Try ends here, so the connection is still closed.
        Threading.Thread.ResetAbort()
      End Try

      objConnection.DisConnect()
    End If

    ' This runs even when Connect failed, and it leaves objConnection as Nothing, so an instance
    ' can run Watch only once.
    objCommand.Dispose()
    objCommand = Nothing

    objConnection.Dispose()
    objConnection = Nothing
  End Sub
End Class
