' Represents one add-in event, raised either by an Outlook-side item identified by folder and
' entry IDs or by a cRM record identified by table name and GUID. Source, DataType and ActionType
' classify the event. The TableName property and ContactType keep each other in step: a table name
' can be derived from the contact type, and setting a name can set the contact type. EventKey and
' Equals both rely on the same identifying fields, chosen by Source, and Clone copies all of them
' so a copy compares equal to the original.
Imports System.ComponentModel

Namespace Events
    ''' <summary>
    ''' class for Add-in events
    ''' </summary>
    Public Class clsEventInfo
        Implements ICloneable

        Public Source As EventSource
        Public DataType As EventDataType
        Friend ActionType As modConnector.EventActionType

        Public ContactType As ContactEntryType

        Public FolderID As String = String.Empty
        Public EntryID As String = String.Empty
        Public DeletedID As String = String.Empty

        ''' <summary>
        ''' Table name used as event processing category for cRM events
        ''' </summary>
        Private strTableName As String = String.Empty

        ''' <summary>
        ''' Event source entry ID for cRM events
        ''' </summary>
        Public GUID As Guid = Guid.NewGuid()
        Public OwnerName As String = String.Empty
        ''' <summary>
        ''' Only ToString reads this count, and it reports the attempt number only once the count is
        ''' above 1.
        ''' </summary>
        Public RepeatCount As Integer = 0

        ''' <summary>
        ''' DeletedID, OwnerName and RepeatCount are not reset here, so they keep their initializer
        ''' values.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Source = EventSource.Undefined
            DataType = EventDataType.Unspecified
            ContactType = ContactEntryType.None
            ActionType = modConnector.EventActionType.Undefined

            strTableName = String.Empty
            GUID = New Guid
            FolderID = String.Empty
            EntryID = String.Empty

        End Sub

        Public Property TableName() As String
            Get
                ' A derived name is written back into the field, so later reads and the setter
                ' treat it as already set.
                If String.IsNullOrEmpty(strTableName) Then
                    Select Case ContactType
                        Case ContactEntryType.None
                            ' With no contact type the name stays empty, so the getter returns an
                            ' empty string and tries again on the next read.
                            strTableName = strTableName
                        Case ContactEntryType.CompanyOnly
                            strTableName = "FIRMEN"
                        Case Else
                            strTableName = "PERSONEN"
                    End Select
                End If
                Return strTableName
            End Get
            Set(ByVal value As String)

                If Not String.IsNullOrEmpty(value) Then
                    ' ContactType is inferred only while no name is stored. If ContactType is
                    ' PersonOnly and TableName is read once, giving "PERSONEN", then setting
                    ' "FIRMEN" changes the name but leaves ContactType as PersonOnly.
                    If strTableName = String.Empty Then
                        If value.ToUpper = "PERSONEN" Then
                            ContactType = ContactEntryType.PersonOnly
                        End If
                        If value.ToUpper = "FIRMEN" Then
                            ContactType = ContactEntryType.CompanyOnly
                        End If

                        strTableName = value
                    Else
                        strTableName = value
                    End If
                Else
                    ' A null or empty value clears both the name and the contact type, so the
                    ' getter then derives nothing and returns an empty string.
                    strTableName = String.Empty
                    ContactType = ContactEntryType.None
                End If

            End Set
        End Property

        Public Property DataTypeName() As String
            Get
                DataTypeName = DataType.ToString()
            End Get
            Set(ByVal value As String)

                ' A null value throws here. Unknown names map to Unspecified.
                Select Case value.ToUpper
                    Case "EMAIL"
                        DataType = EventDataType.Mail
                    Case "CONTACT"
                        DataType = EventDataType.Contact
                    Case "APPOINTMENT"
                        DataType = EventDataType.Appointment
                    Case "TASK"
                        DataType = EventDataType.Task
                    Case Else
                        DataType = EventDataType.Unspecified
                End Select

            End Set
        End Property

        Public ReadOnly Property EventKey() As String
            Get
                Dim MyEventKey As String = String.Empty

                ' An undefined source gives an empty key.
                If Not Source = EventSource.Undefined Then

                    ' The key holds numeric values in the form "source|datatype|action|" rather
                    ' than member names.
                    MyEventKey = CStr(CInt(Source)) & "|" & _
                            CStr(CInt(DataType)) & "|" & _
                           CStr(CInt(ActionType)) & "|"

                    If Source = EventSource.cRM Then
                        ' This reads the TableName property, so a derived table name is always
                        ' part of the key.
                        MyEventKey &= TableName & "|" & GUID.ToString
                    Else
                        ' Non-cRM keys end in FolderID and EntryID, so two events on the same item
                        ' with the same classification share a key.
                        MyEventKey &= FolderID & "|" & EntryID
                    End If

                End If

                Return MyEventKey
            End Get
        End Property

        Public ReadOnly Property EventKeyExtended() As String
            Get
                ' With an undefined source this still returns "|" followed by the owner name.
                Return EventKey & "|" & OwnerName
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim blnRet As Boolean = False

            ' Exit Function returns the default False for Nothing or for an object of another
            ' type.
            If obj Is Nothing OrElse Not TypeOf obj Is clsEventInfo Then Exit Function

            Dim eI As clsEventInfo = CType(obj, clsEventInfo)

            ' The branch depends only on this instance's Source. The other event's Source,
            ' ActionType and OwnerName are not compared, and cRM events compare the derived
            ' TableName.
            If Me.DataType = eI.DataType Then
                If Me.Source = EventSource.cRM Then
                    If Me.TableName = eI.TableName And Me.GUID = eI.GUID Then
                        blnRet = True
                    End If
                Else
                    If Me.FolderID = eI.FolderID And Me.EntryID = eI.EntryID Then
                        blnRet = True
                    End If
                End If
            End If

            Return blnRet
        End Function

        Public Overloads Overrides Function ToString() As String
            Dim strText As String

            strText = Source.ToString & " Event "
            strText &= "(" & objConnector.Current_cRMUser_Name & ") :: "
            strText &= DataType.ToString & " = "
            strText &= ActionType.ToString & ", "
            Select Case Source
                Case 0
                    If Val(DataType) <> 0 Then
                        strText &= "EntryID = " & EntryID & " in folder " & FolderID
                    End If
                Case Else
                    ' This reads the field rather than the TableName property, so a name that has
                    ' not been derived yet shows as empty.
                    strText &= "SID = " & GUID.ToString & " in table " & strTableName
            End Select
            ' A RepeatCount of 3 appends " (3. attempt)".
            If RepeatCount > 1 Then strText &= " (" & RepeatCount.ToString & ". attempt)"

            Return strText
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone

            ' The copy keeps the same GUID, TableName, FolderID and EntryID, so Equals and
            ' EventKey match the original until a field on either one changes.
            Clone = Me.MemberwiseClone

        End Function

    End Class

End Namespace
