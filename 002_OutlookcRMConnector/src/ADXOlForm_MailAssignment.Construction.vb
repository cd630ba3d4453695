' Sets up the mail assignment pane form. The constructor builds the controls, subscribes to
' language changes, stores itself in objFormMailAssignment, takes tooltip timings from the
' connector settings and upper-cases the tab captions on newer Outlook versions. The fields hold
' selection state and start empty or False.
Imports AddinExpress.OL
Imports Infragistics
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Microsoft.Office.Interop

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

#Region "Variables"

    Private lstMailConcerns As New List(Of MailConcern)
    Private lstMailLinks As New List(Of MailLink)
    Private lstMailSIDs As New List(Of String)
    Private strMailSIDs As String = String.Empty
    Private strSelectionIDs As String = String.Empty
    Private strFirstMailSID As String = String.Empty
    Private lstCategories As New List(Of String)
    Private lstContacts As New List(Of String)
    Private lstLinks As New List(Of String)



    Private bolMultiSelection As Boolean = False
    Private bolShowCategories As Boolean = False
    Private bolInitialized As Boolean = False
    Private intSelCount As Int32 = 0

    Private bolSelChange As Boolean = False

#End Region

#Region "Functions/Methods"

    Public Sub New()

        Me.InitializeComponent()

        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        objFormMailAssignment = Me

        With UltraToolTipManager1
            .InitialDelay = objConnector.Settings.TooltippDelay
            .AutoPopDelay = objConnector.Settings.TooltippDuration
        End With

        ' Val reads only the leading number of the version string, so "14.0.0.7015" gives 14 and
        ' the three captions become upper-case, while "12.0.0.6423" gives 12 and leaves them
        ' unchanged.
        If Val(objOLAddinModule.OutlookApp.Version) > 12 Then
            With Me.UltraTabControl1
                .Tabs(0).Text = .Tabs(0).Text.ToUpper
                .Tabs(1).Text = .Tabs(1).Text.ToUpper
                .Tabs(2).Text = .Tabs(2).Text.ToUpper
            End With
        End If

        Me.Set_SplitterPos()

        ' The handler runs once directly so the texts match the current language before any change
        ' event fires. bolInitialized is set afterwards, so it is still False during this first
        ' call.
        Language_Changed()
        bolInitialized = True
    End Sub
#End Region

End Class
