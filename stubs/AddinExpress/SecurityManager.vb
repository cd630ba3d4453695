' Stand-in for the add-in framework's Outlook security manager (AddinExpress.Outlook.SecurityManager). It switches off
' Outlook's object-model security prompts for the add-in; the Outlook stand-in shows no such prompts, so the calls only
' keep their state.
Namespace AddinExpress.Outlook

    Public Class SecurityManager
        Inherits Component

        ''' <summary>Whether the add-in asked for Outlook's security warnings to be off.</summary>
        Public Property DisableCDOWarnings As Boolean

        ''' <summary>Registration of the security manager's helper server (32 bit); nothing to register here.</summary>
        Public Shared Sub SecManRegisterServer()
        End Sub

        ''' <summary>Registration of the security manager's helper server (64 bit); nothing to register here.</summary>
        Public Shared Sub SecManRegisterServer64()
        End Sub

    End Class

End Namespace
