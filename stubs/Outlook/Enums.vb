' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook) and Office's CommandBars
' (Microsoft.Office.Core): the Ol* enumerations, with the members the add-in uses (and the ones the
' stand-in itself hands out), values as documented for Outlook; CommandBars, which the add-in only passes on.

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olPostItem = 6
    End Enum

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderTasks = 13
    End Enum

    Public Enum OlObjectClass
        olAppointment = 26
        olContact = 40
        olMail = 43
        olPost = 45
        olReport = 46
        olTask = 48
        olTaskRequest = 49
        olMeetingRequest = 53
    End Enum

    Public Enum OlUserPropertyType
        olText = 1
    End Enum

    Public Enum OlSensitivity
        olNormal = 0
        olPrivate = 2
    End Enum

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlMeetingStatus
        olNonMeeting = 0
        olMeeting = 1
    End Enum

    Public Enum OlTaskStatus
        olTaskNotStarted = 0
        olTaskInProgress = 1
        olTaskComplete = 2
        olTaskWaiting = 3
        olTaskDeferred = 4
    End Enum

    Public Enum OlMailingAddress
        olNone = 0
        olHome = 1
        olBusiness = 2
    End Enum

    Public Enum OlSaveAsType
        olMSG = 3
    End Enum

    Public Enum OlAddressEntryUserType
        olExchangeUserAddressEntry = 0
        olExchangeRemoteUserAddressEntry = 5
        olOutlookContactAddressEntry = 10
        olSmtpAddressEntry = 30
    End Enum

End Namespace

Namespace Microsoft.Office.Core

    ''' <summary>Stand-in for Office's CommandBars collection: the add-in only passes it along.</summary>
    Public Class CommandBars
    End Class

End Namespace
