''' <summary>
''' Inspector-Bereich einer Aufgabe: wie ADXOlForm_ApptDetails der cRM-Kommunikationsdatensatz der
''' Aufgabe mit Person, Firma, Mitarbeiter, Ursprungs-Mail und Verknüpfungen.
''' </summary>
Public Class ADXOlForm_TaskDetails
    Inherits ADXOlForm_ApptDetails

    Public Sub New()
        MyBase.New("taskitem")
        Me.Name = "ADXOlForm_TaskDetails"
    End Sub

End Class
