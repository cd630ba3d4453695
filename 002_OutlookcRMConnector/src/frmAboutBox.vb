''' <summary>
''' Info-Fenster: Produktname, Version, Lizenzstand und Download-Adresse. Die Werte setzt der
''' Aufrufer (AddinModule) vor dem Anzeigen; eine leere Version wird nicht angezeigt.
''' </summary>
Public Class frmAboutBox

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        Language_Changed()
    End Sub

    Private Sub Language_Changed()
        Me.Text = GetCultureString("000020")
        lblProduct.Text = "WELROTRA " & GetCultureString("001086")
        btnOK.Text = GetCultureString("000119")
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Lizenztext, zeilenweise (vbNewLine)
    ''' </summary>
    Public Property LicenseInfo As String
        Get
            Return txtLicenseInfo.Text
        End Get
        Set(ByVal value As String)
            txtLicenseInfo.Text = IsNullOrNothing(value, "").ToString
        End Set
    End Property

    ''' <summary>
    ''' Anzuzeigende Version, z. B. "5.2.1"
    ''' </summary>
    Public Property DisplayVersion As String
        Get
            Return strVersion
        End Get
        Set(ByVal value As String)
            strVersion = IsNullOrNothing(value, "").ToString.Trim
            lblVersion.Text = IIf(strVersion.Length > 0, "Version " & strVersion, "").ToString
        End Set
    End Property
    Private strVersion As String = String.Empty

    ''' <summary>
    ''' Web-Adresse; ein Klick auf den Link öffnet sie im Standard-Browser.
    ''' </summary>
    Public Property DisplayWebSite As String
        Get
            Return lnkWebSite.Text
        End Get
        Set(ByVal value As String)
            lnkWebSite.Text = IsNullOrNothing(value, "").ToString.Trim
        End Set
    End Property

#End Region

    Private Sub lnkWebSite_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkWebSite.LinkClicked
        If lnkWebSite.Text.Length > 0 Then
            Try
                Process.Start(lnkWebSite.Text)
            Catch ex As Exception
                objLogger.Write(ex, "Failed to open " & lnkWebSite.Text, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub frmAboutBox_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub

#Region "Theme"
    Private Sub frmAboutBox_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If objOLAddinModule IsNot Nothing Then Me.BackColor = objOLAddinModule.ThemeBackColor
    End Sub
#End Region

End Class
