' Polls the running processes named "crm.ovl" and counts those whose main window title begins,
' case-insensitively, with the watched project name. Watch loops until its thread is aborted. It
' calls the callback with the count and key only when the count differs from the previous poll.
' The first poll always reports, because the starting value is -1.
Option Explicit On
Option Strict On

Imports System
Imports System.Diagnostics
Imports System.Threading

Public Class ProjectWatchDog
    Private CallbackAddress As cRM_WatchDogEvent
    Private WatchDogName As String
    Private WatchName As String
    Private SleepMilliSeconds As Integer

    Public Sub New(ByVal ProjectName As String, ByVal KeyName As String, ByVal Interval As Integer, ByVal CallbackProcedure As cRM_WatchDogEvent)
        WatchDogName = KeyName
        WatchName = ProjectName
        SleepMilliSeconds = Interval
        ' Zero or negative intervals fall back to 500 ms, so the loop always pauses between polls.
        If SleepMilliSeconds <= 0 Then SleepMilliSeconds = 500
        CallbackAddress = CallbackProcedure
    End Sub

    Public Sub Watch()
        Dim LastCount As Integer = -1
        Dim ActCount As Integer = 0
        Dim Instance As Integer
        Dim Processes() As Process
        Dim bTermination As Boolean = False

        Thread.Sleep(SleepMilliSeconds)
        Do
            Try
                ActCount = 0
                Thread.Sleep(100)       'safety wait
                App_DoEvents()
                Processes = Process.GetProcessesByName("crm.ovl")
                Try
                    If Processes.Length > 0 Then
                        For Instance = 0 To Processes.Length - 1
                            With Processes(Instance)
                                ' A process without a main window has an empty title and is not
                                ' counted; watching "Sales" counts "SALES - Main" but not "My
                                ' Sales".
                                If .MainWindowTitle.Length > 0 AndAlso .MainWindowTitle.ToUpper.StartsWith(WatchName.ToUpper) Then
                                    ActCount += 1
                                End If
                            End With
                        Next
                    End If
                Finally
                    ' Every returned Process is disposed each round, whether it matched or not,
                    ' because the next poll fetches a fresh array.
                    For Instance = 0 To Processes.Length - 1
                        Processes(Instance).Dispose()
                    Next
                    Processes = Nothing
                End Try
                If ActCount <> LastCount Then
                    LastCount = ActCount
                    If Not CallbackAddress Is Nothing Then CallbackAddress.Invoke(ActCount, WatchDogName)
                End If
            Catch ex As ThreadAbortException
                ' Only a thread abort ends the loop; any other exception is not caught here and
                ' leaves Watch.
                bTermination = True
                Exit Do
            End Try
            If Not bTermination Then Thread.Sleep(SleepMilliSeconds)
        Loop
    End Sub
End Class
