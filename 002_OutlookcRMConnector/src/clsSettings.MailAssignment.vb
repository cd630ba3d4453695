Option Explicit On

Partial Public Class clsSettings

#Region "Forms.."

    ''' <summary>
    ''' Breite der Kontakte-Gruppe im Mail-Zuordnungsfenster (Splitter-Position); 0 = nicht gespeichert.
    ''' </summary>
    Public Property MailZuordnung_Kontakte As Integer
        Get
            Return Me.SplitterPos("MailZuordnung_Kontakte")
        End Get
        Set(ByVal value As Integer)
            Me.SplitterPos("MailZuordnung_Kontakte") = value
        End Set
    End Property

    ''' <summary>
    ''' Breite der Verknüpfungen-Gruppe im Mail-Zuordnungsfenster (Splitter-Position); 0 = nicht gespeichert.
    ''' </summary>
    Public Property MailZuordnung_Links As Integer
        Get
            Return Me.SplitterPos("MailZuordnung_Links")
        End Get
        Set(ByVal value As Integer)
            Me.SplitterPos("MailZuordnung_Links") = value
        End Set
    End Property

    ''' <summary>
    ''' Allgemeiner Wert aus der Sektion "General", z. B. Settings("Optionen.Allgemein") für die
    ''' Breite der Liste der allgemeinen Optionen. Ein nicht gespeicherter Wert ergibt "0".
    ''' </summary>
    Default Public Property Item(ByVal KeyName As String) As String
        Get
            Return GetRegistryValue("General", KeyName, "0", False)
        End Get
        Set(ByVal value As String)
            SetRegistryValue("General", KeyName, IsNullOrNothing(value, "").ToString, False)
        End Set
    End Property

#End Region

End Class
