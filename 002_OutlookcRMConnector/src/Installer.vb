Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Security
Imports System.Security.Policy
Imports System.Security.Permissions

<RunInstaller(True)>
Public Class Installer
    Inherits System.Configuration.Install.Installer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing AndAlso (Not components Is Nothing)) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    ' Beachten Sie, dass die folgende Prozedur für Microsoft Windows-Komponenten-Designer erforderlich ist
    ' Kann mit dem Windows-Komponenten-Designer modifiziert werden  
    ' Das Codeverwendungs-Editor ist nicht dafür geeignet, sie zu ändern.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ' These are only necessary if you need to configure Code Access Security (CAS) policy.

    Private ReadOnly installPolicyLevel As String = "Machine"
    Private ReadOnly permissionSetName As String = "FullTrust"
    Private ReadOnly codeGroupDescription As String = "Berechtigungen des WELROTRA cRM Connectors Outlook"
    Private ReadOnly productName As String = "Outlook_cRMConnector"
    Private ReadOnly debugBreakOnInstall As Boolean = False

    ' codeGroupName is generated with the InstallDirectory to avoid collisions with other applications. This is
    ' assigned in the CodeGroupName property.
    Private _codeGroupName As String = String.Empty
    Private ReadOnly Property CodeGroupName() As String
        Get
            If Me.debugBreakOnInstall Then
                Debugger.Break()
            End If

            Me._codeGroupName = "[" & Me.productName & "] " & Me.InstallDirectory

            Return Me._codeGroupName
        End Get
    End Property

    ' Returns the directory where the application is to be installed. This query's the installer's parameters
    ' and uses the application executable as a basis to calculate the install directory.
    Private ReadOnly Property InstallDirectory() As String
        Get
            Dim exePath = Me.Context.Parameters.Item("assemblypath")
            Dim directoryPath = exePath.Substring(0, exePath.LastIndexOf(IO.Path.DirectorySeparatorChar))

            If Not directoryPath.EndsWith("\") Then
                directoryPath += "\"
                directoryPath += "*"
            End If

            Return directoryPath
        End Get
    End Property

    ' Called during the installation phase of the setup.
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)

        MyBase.Install(stateSaver)

        Try
            Me.ConfigureCodeAccessSecurity()
        Catch ex As Exception
            MyMsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.ProductName)

            ' This class inherits from the installer, so Rollback is available.
            Me.Rollback(stateSaver)
        End Try

    End Sub

    ' Add a code group to the PolicyLevel object - this code group applies to 
    ' any assembly found in the install directory and grants it full trust. 
    ' If our code group is already present, nothing is added.
    Private Sub ConfigureCodeAccessSecurity()

        ' Obtain the policy object for the machine level of security
        Dim machine As PolicyLevel = Me.GetPolicyLevel()
        Dim group As CodeGroup = Me.GetCodeGroup(machine)

        ' If we already have the code group, don't add another one.
        If group Is Nothing Then

            Dim fullTrust As PermissionSet = New NamedPermissionSet(Me.permissionSetName)
            Dim membershipCondition As IMembershipCondition = New UrlMembershipCondition(Me.InstallDirectory)

            ' Assign the grant set to the membership condition and create the code group
            Dim grantPermissions As PolicyStatement = New PolicyStatement(fullTrust)
            group = New UnionCodeGroup(membershipCondition, grantPermissions) With {
            .Description = Me.codeGroupDescription,
            .Name = Me.CodeGroupName
        }

            ' Add the code group to the machine policy level
            machine.RootCodeGroup.AddChild(group)

            SecurityManager.SavePolicy()
        End If
    End Sub

    Private Function GetPolicyLevel() As PolicyLevel

        Dim machine As PolicyLevel = Nothing
        Dim polEnum As IEnumerator = SecurityManager.PolicyHierarchy()

        While polEnum.MoveNext()
            Dim policyLevelObj As PolicyLevel = DirectCast(polEnum.Current, PolicyLevel)

            If policyLevelObj.Label.CompareTo(Me.installPolicyLevel) = 0 Then
                machine = policyLevelObj
                Exit While
            End If
        End While

        If machine Is Nothing Then
            Throw New ApplicationException("Could not find Machine Policy level. Code Access Security is not configured for this application.")
        End If

        Return machine
    End Function

    Private Function GetCodeGroup(ByVal level As PolicyLevel) As CodeGroup

        For Each currentGroup As CodeGroup In level.RootCodeGroup.Children
            If currentGroup.Name.CompareTo(Me.CodeGroupName) = 0 Then
                Return currentGroup
            End If
        Next

        Return Nothing
    End Function

    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
        If Me.debugBreakOnInstall Then
            Debugger.Break()
        End If

        MyBase.Uninstall(savedState)

        Try
            Me.UninstallCodeAccessSecurity()
        Catch ex As Exception
            MyMsgBox(GetCultureString("000515") & " " & ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.ProductName)
        End Try
    End Sub

    ' Remove the code group we added during setup.
    Private Sub UninstallCodeAccessSecurity()
        ' Obtain the policy object for the machine level of security
        Dim machine As PolicyLevel = Me.GetPolicyLevel()
        Dim group As CodeGroup = Me.GetCodeGroup(machine)

        If group IsNot Nothing Then
            machine.RootCodeGroup.RemoveChild(group)

            SecurityManager.SavePolicy()
        End If
    End Sub
End Class
