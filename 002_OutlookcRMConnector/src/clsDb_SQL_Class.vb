' Two helpers wrap SQL Server access so that failures come back as False instead of exceptions.
' clsSQL_Connection holds one SqlConnection and at most one open transaction, and records each
' error in LastError besides logging it. clsSQL_Reader gets a fresh connection from
' clsDb_SQL.Get_Connection for every query and exposes the open SqlDataReader as ResultSet. It
' keeps that connection until Close or Dispose. Callers must check the Boolean results: first
' Connect, then Transaction_Start and Commit or Rollback; or first Get_QueryResult, then read
' ResultSet, then Close.
Imports System.Data.SqlClient
Imports Outlook_cRMConnector.modStandard
Imports UNI_Logger


Public Class clsSQL_Connection
  Implements IDisposable
  Public LastError As String
  Public CurrentTransaction As SqlTransaction = Nothing
  Public Connection As SqlConnection = Nothing
  ''' <summary>
  ''' This flag makes cleanup run once; a second Dispose call changes nothing.
  ''' </summary>
  Private disposedValue As Boolean = False        ' To detect redundant calls

#Region " IDisposable Support "
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      ' Any pending transaction is disposed before its connection is closed, so nothing refers to
      ' a closed connection afterwards.
      If Not (Me.CurrentTransaction Is Nothing) Then
        Me.CurrentTransaction.Dispose()
        Me.CurrentTransaction = Nothing
      End If

      If Not (Me.Connection Is Nothing) Then
        With Me.Connection
          If (.State <> ConnectionState.Closed) Then
            .Close()
          End If
          .Dispose()
        End With
        Me.Connection = Nothing
      End If
    End If
    Me.disposedValue = True
  End Sub
#End Region ' IDisposable Support 
  ''' <summary>
  ''' Only creates the connection object; Connect must be called before the connection is used.
  ''' </summary>
  Public Sub New(ByVal ConnectionString As String)
    Connection = New SqlConnection(ConnectionString)
  End Sub
  Public Function Connect() As Boolean
    Dim bolResult As Boolean = False

    Try
      ' A Broken connection is closed first so that the Closed branch below can open it again.
      If (Connection.State = ConnectionState.Broken) Then
        DisConnect()
      End If

      If (Connection.State = ConnectionState.Closed) Then
        Connection.Open()

        While Connection.State = ConnectionState.Connecting
          System.Threading.Thread.Sleep(100)
        End While
      End If

      ' Executing and Fetching count as usable because the connection is open. Any other state,
      ' such as Closed after a failed open, returns False and puts the state name in LastError.
      Select Case Connection.State
        Case ConnectionState.Open,
             ConnectionState.Executing,
             ConnectionState.Fetching
          bolResult = True
        Case Else
          bolResult = False
          Me.LastError = Connection.State.ToString
          Outlook_cRMConnector.modStandard.objLogger.Write("Db connection failed with state = " & Me.LastError,
                             Log.UNILOG_MSGLEVEL.UNILOG_DB_ERROR,
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                             System.Reflection.MethodBase.GetCurrentMethod().Name,
                             System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
      End Select
    Catch ex As SqlException
      Me.LastError = ex.Message
      Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    Catch ex As Exception
      Me.LastError = ex.Message
      Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    End Try

    Return bolResult
  End Function
  ''' <summary>
  ''' Leaves the object reusable, because Connect can reopen the same SqlConnection. Failures are
  ''' logged and never thrown.
  ''' </summary>
  Public Sub DisConnect()
    Try
      If Not (Connection Is Nothing) Then
        If (Connection.State <> ConnectionState.Closed) Then
          Connection.Close()
        End If
      End If
    Catch ex As SqlException
      Me.LastError = ex.Message
      Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    Catch ex As Exception
      Me.LastError = ex.Message
      Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    End Try
  End Sub
  Public Function Transaction_Start(ByVal Name As String, Optional ByVal Isolation As System.Data.IsolationLevel = System.Data.IsolationLevel.Unspecified) As Boolean
    Dim bolResult As Boolean = False

    ' Only one transaction is allowed at a time; a second call while one is open returns False and
    ' leaves the first untouched. On a closed connection BeginTransaction throws, which is caught
    ' and also returns False.
    If (Me.CurrentTransaction Is Nothing) Then
      Try
        Me.CurrentTransaction = Connection.BeginTransaction(Isolation, Name)
        bolResult = True
      Catch ex As SqlException
        Me.LastError = ex.Message
        Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
      Catch ex As Exception
        Me.LastError = ex.Message
        Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
      End Try
    End If

    Return bolResult
  End Function
  Public Function Transaction_Commit() As Boolean
    Dim bolResult As Boolean = False

    If Not (Me.CurrentTransaction Is Nothing) Then
      Try
        Me.CurrentTransaction.Commit()
        bolResult = True
      Catch ex As SqlException
        Me.LastError = ex.Message
        Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
      Catch ex As Exception
        Me.LastError = ex.Message
        Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
      Finally
        ' The reference is cleared even when Commit fails, so IsInTransaction turns False and a
        ' new transaction can be started.
        Me.CurrentTransaction = Nothing
      End Try
    End If
    Return bolResult
  End Function
  Public Function Transaction_Rollback() As Boolean
    Dim bolResult As Boolean = False

    If Not (Me.CurrentTransaction Is Nothing) Then
      Try
        Me.CurrentTransaction.Rollback()
        bolResult = True
      Catch ex As SqlException
        Me.LastError = ex.Message
        Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
      Catch ex As Exception
        Me.LastError = ex.Message
        Outlook_cRMConnector.modStandard.objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
      Finally
        ' As with Commit, a failed Rollback still clears the transaction, and the method returns
        ' False.
        Me.CurrentTransaction = Nothing
      End Try
    End If

    Return bolResult
  End Function

  Public ReadOnly Property IsConnected() As Boolean
    Get
      Dim bolRes As Boolean = False

      ' The getter blocks while the connection is still opening, then judges the settled state.
      ' Closed and Broken give False.
      If (Connection.State = ConnectionState.Connecting) Then
        While Connection.State = ConnectionState.Connecting
          System.Threading.Thread.Sleep(100)
        End While
      End If


      Select Case Connection.State
        Case ConnectionState.Open,
             ConnectionState.Connecting,
             ConnectionState.Executing,
             ConnectionState.Fetching
          bolRes = True
      End Select

      Return bolRes
    End Get
  End Property
  Public ReadOnly Property IsInTransaction() As Boolean
    Get
      If (Not (Me.CurrentTransaction Is Nothing)) Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property
End Class

''' <summary>
''' Runs one text query at a time and keeps the reader and its connection open until Close, because
''' the reader needs the connection to fetch rows.
''' </summary>
Public Class clsSQL_Reader
  Implements IDisposable
  Public LastError As String
  Public ResultSet As SqlDataReader
  ''' <summary>
  ''' objDb hands out connections; objConnection is the connection currently behind ResultSet.
  ''' </summary>
  Private objDb As clsDb_SQL
  Private objConnection As clsSQL_Connection
  Private disposedValue As Boolean = False    ' To detect redundant calls
  Private intCommandTimeOut As Integer = 0

#Region " IDisposable Support "
  ' IDisposable
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      Me.Close()
      ' Only the reference to the shared clsDb_SQL is dropped; that object is not disposed, since
      ' the caller passed it in.
      Me.objDb = Nothing
    End If
    Me.disposedValue = True
  End Sub
#End Region

  ''' <summary>
  ''' Only the reference is stored. A CommandTimeOut of 0 means the SqlCommand waits without a
  ''' limit.
  ''' </summary>
  Public Sub New(ByRef Db_Connection As clsDb_SQL, Optional ByVal CommandTimeOut As Integer = 0)
    objDb = Db_Connection
    intCommandTimeOut = CommandTimeOut
  End Sub

  Public Function Get_QueryResult(ByVal SelectCommand As String, Optional ByVal Behaviour As CommandBehavior = CommandBehavior.Default) As Boolean
    Dim objCommand As New SqlClient.SqlCommand
    Dim bolResult As Boolean = False
    Outlook_cRMConnector.modStandard.objLogger.Write("Executing query = " & SelectCommand,
                             Log.UNILOG_MSGLEVEL.UNILOG_CONFIG,
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                             System.Reflection.MethodBase.GetCurrentMethod().Name,
                             System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    ' Releases any earlier result and its connection first, so each call replaces the previous
    ' ResultSet.
    Close()

    Try
      objConnection = objDb.Get_Connection()
      If objConnection.Connect() Then
        With objCommand
          .Connection = objConnection.Connection
          .CommandTimeout = Me.intCommandTimeOut
          .CommandType = CommandType.Text
          .CommandText = SelectCommand
          .Prepare()
          ResultSet = .ExecuteReader(Behaviour)
        End With

        ' True only when Connect succeeded and ExecuteReader returned. A failed connect or any
        ' exception gives False, and the error is logged together with the command text.
        bolResult = True
      End If
    Catch ex As SqlException
      Outlook_cRMConnector.modStandard.objLogger.Write(ex.Message & " (Command = '" & SelectCommand & "')",
                             Log.UNILOG_MSGLEVEL.UNILOG_DB_ERROR,
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                             System.Reflection.MethodBase.GetCurrentMethod().Name,
                             System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    Catch ex As Exception
      Outlook_cRMConnector.modStandard.objLogger.Write(ex.Message & " (Command = '" & SelectCommand & "')",
                             Log.UNILOG_MSGLEVEL.UNILOG_DB_ERROR,
                             System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                             System.Reflection.MethodBase.GetCurrentMethod().Name,
                             System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    Finally
      objCommand = Nothing
    End Try

    Return bolResult
  End Function
  Public Sub Close()
    If Not (ResultSet Is Nothing) Then
      With ResultSet
        ' The reader is closed before its connection is disconnected; closing the connection first
        ' would leave the reader unusable anyway.
        If Not .IsClosed Then .Close()
      End With
      ResultSet = Nothing
    End If

    If Not (Me.objConnection Is Nothing) Then
      With Me.objConnection
        ' DisConnect runs only for a connection still open, while Dispose always runs, so each
        ' connection from Get_QueryResult is released exactly once.
        If .IsConnected Then .DisConnect()
        .Dispose()
      End With
      Me.objConnection = Nothing
    End If
  End Sub
End Class
