''' <summary>
''' Declares the callback signatures for reporting table changes, database events, last-check times
''' and watchdog instance counts.
''' </summary>
Public Delegate Sub SQL_TableEvent(ByVal TableName As String, ByVal WatchDogName As String)

Public Delegate Sub UNI_DbEvent(ByVal eventInfo As Outlook_cRMConnector.Events.clsEventInfo)

Public Delegate Sub UNI_DbLastCheck(ByVal LastCheck As Double)

Public Delegate Sub cRM_WatchDogEvent(ByVal InstanceCount As Integer, ByVal WatchDogName As String)
