' Defines the codes that classify an event: its source, the kind of item, the shape of a contact
' entry, and the index of each field within an event string.
Namespace Events

    Public Enum ContactEntryType As Integer
        None = 0
        PersonOnly = 1
        CompanyOnly = 2
        PersonWithCompany = 3
    End Enum

    Public Enum EventDataType As Integer
        Unspecified = 0
        Mail = 1
        Contact = 2
        Appointment = 3
        Task = 4
        Fax = 5
    End Enum

    Public Enum EventSource As Integer
        Undefined = -1
        Outlook = 0
        cRM = 1
    End Enum

    ''' <summary>
    ''' These are zero-based indexes, and the fields at 3 to 5 each hold one of two meanings, as the
    ''' member names give.
    ''' </summary>
    Public Enum EventStringPosition As Integer
        Source = 0
        DataType = 1
        ActionType = 2
        TableNameOrFolderID = 3
        GuidOrEntryID = 4
        OwnerNameOrDeletedID = 5
        RepeatCount = 6
    End Enum

End Namespace
