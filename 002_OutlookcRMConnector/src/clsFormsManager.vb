Option Explicit On

Imports System.Threading
Imports UNI_Logger

''' <summary>
''' Zeigt die Formulare und Dialoge des Add-ins an. Er wird im AddinInitialize auf dem Outlook-
''' (UI-)Thread erzeugt; die Dialoge werden auch von den Arbeits-Threads (Ereignispuffer, Abgleich)
''' angefordert.
''' - Modale Dialoge laufen auf dem Thread des Aufrufers (eigene Nachrichtenschleife), der auf das
'''   Ergebnis wartet.
''' - Nicht modale Formulare werden auf dem UI-Thread angezeigt, damit sie bedienbar bleiben.
''' - Ist Outlook nicht bereit (kein aktiver Explorer), wird ein Dialog zurückgehalten und bei der
'''   nächsten Aktivierung eines Explorers oder Inspectors angezeigt (ShowPendingDialogs). Ein
'''   Arbeits-Thread wartet so lange auf die Antwort; ein nicht modales Formular kehrt sofort zurück.
''' - Offene modale Dialoge der Arbeits-Threads gelten ebenfalls als ausstehend: sie gehören keinem
'''   Outlook-Fenster und werden bei der Aktivierung wieder nach vorn geholt.
''' </summary>
Public Class clsFormsManager

#Region "Properties"

    ''' <summary>
    ''' Ein zurückgehaltenes Formular
    ''' </summary>
    Private Class PendingForm
        Public Form As Form
        Public Modal As Boolean
        ' Nur modale Dialoge eines Arbeits-Threads: wird gesetzt, sobald der Dialog angezeigt werden darf
        Public Release As ManualResetEvent
    End Class

    Private ReadOnly objLock As New Object
    Private lstPending As New List(Of PendingForm)
    ' Geöffnete modale Dialoge, die nicht auf dem UI-Thread laufen
    Private lstOpenDialogs As New List(Of Form)
    ' Hilfssteuerelement des UI-Threads für Invoke
    Private objInvoker As Control = Nothing

    ''' <summary>
    ''' True, wenn Dialoge auf die Anzeige oder auf eine Antwort warten
    ''' </summary>
    Public ReadOnly Property HasPendingDialogs As Boolean
        Get
            SyncLock objLock
                Return lstPending.Count > 0 OrElse lstOpenDialogs.Count > 0
            End SyncLock
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        Try
            objInvoker = New Control
            ' Das Handle bindet das Steuerelement an den erzeugenden (UI-)Thread.
            Dim hWnd As IntPtr = objInvoker.Handle
        Catch ex As Exception
            objInvoker = Nothing
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Zeigt ein Formular an.
    ''' </summary>
    ''' <param name="Form">Formular</param>
    ''' <param name="Modal">True: als Dialog anzeigen und auf das Ergebnis warten</param>
    ''' <returns>Ergebnis des Dialogs; bei nicht modalen Formularen None</returns>
    Public Function ShowForm(ByVal Form As Form, ByVal Modal As Boolean) As DialogResult
        Dim enumResult As DialogResult = DialogResult.None

        If Form Is Nothing Then Return enumResult

        Try
            AddForm(Form)

            If Not IsOutlookReady() AndAlso (Not Modal OrElse Not IsUIThread()) Then
                ' Zurückhalten bis zur nächsten Explorer-/Inspector-Aktivierung
                Dim objPending As New PendingForm With {.Form = Form, .Modal = Modal}
                If Modal Then objPending.Release = New ManualResetEvent(False)
                SyncLock objLock
                    lstPending.Add(objPending)
                End SyncLock
                objLogger.Write("Outlook not ready, form '" & Form.Name & "' kept until next activation", Log.UNILOG_MSGLEVEL.Info, "clsFormsManager", "ShowForm", Thread.CurrentThread.ManagedThreadId.ToString)

                If Not Modal Then Return enumResult

                ' Der Arbeits-Thread wartet, bis ShowPendingDialogs den Dialog freigibt.
                objPending.Release.WaitOne()
                objPending.Release.Close()
            End If

            If Modal Then
                enumResult = ShowDialog(Form)
            Else
                ShowModeless(Form)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return enumResult
    End Function

    ''' <summary>
    ''' Meldet ein Formular an, das der Aufrufer selbst anzeigt (MyMsgBox, MyInputBox): es erhält die
    ''' Fenstereinstellungen (im Vordergrund) und wird, solange es als Dialog eines Arbeits-Threads
    ''' offen ist, bei Aktivierungen wieder nach vorn geholt.
    ''' </summary>
    Public Sub AddForm(ByVal Form As Form)
        If Form Is Nothing Then Return

        Try
            Dim bolTopMostOff As Boolean = False
            If objConnector IsNot Nothing AndAlso objConnector.Settings IsNot Nothing Then bolTopMostOff = objConnector.Settings.WinTopMost_Off
            ' Standard: Fenster des Add-ins im Vordergrund; eine vom Aufrufer gesetzte Eigenschaft bleibt.
            If Not bolTopMostOff Then Form.TopMost = True

            ' Nur einmal verbinden
            RemoveHandler Form.Shown, AddressOf Form_Shown
            RemoveHandler Form.VisibleChanged, AddressOf Form_VisibleChanged
            RemoveHandler Form.FormClosed, AddressOf Form_FormClosed
            AddHandler Form.Shown, AddressOf Form_Shown
            AddHandler Form.VisibleChanged, AddressOf Form_VisibleChanged
            AddHandler Form.FormClosed, AddressOf Form_FormClosed
        Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Zeigt die zurückgehaltenen Formulare an und holt offene Dialoge der Arbeits-Threads nach
    ''' vorn. Wird bei der Aktivierung eines Explorers oder Inspectors (UI-Thread) aufgerufen.
    ''' </summary>
    Public Sub ShowPendingDialogs()
        Dim lstShow As List(Of PendingForm)
        Dim lstOpen As List(Of Form)

        SyncLock objLock
            lstShow = New List(Of PendingForm)(lstPending)
            lstPending.Clear()
            lstOpen = New List(Of Form)(lstOpenDialogs)
        End SyncLock

        For Each objPending As PendingForm In lstShow
            Try
                objLogger.Write("Showing pending form '" & objPending.Form.Name & "'", Log.UNILOG_MSGLEVEL.Detail, "clsFormsManager", "ShowPendingDialogs", Thread.CurrentThread.ManagedThreadId.ToString)
                If objPending.Modal Then
                    ' Der wartende Arbeits-Thread zeigt den Dialog selbst an.
                    objPending.Release.Set()
                Else
                    ShowModeless(objPending.Form)
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        Next

        For Each objForm As Form In lstOpen
            Try
                If Not objForm.IsDisposed Then
                    If objForm.InvokeRequired Then
                        objForm.BeginInvoke(New MethodInvoker(AddressOf objForm.Activate))
                    Else
                        objForm.Activate()
                    End If
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Führt die Aktion auf dem UI-Thread aus, ohne auf sie zu warten.
    ''' </summary>
    Public Sub RunOnUIThread(ByVal Action As MethodInvoker)
        If IsUIThread() Then Action() Else objInvoker.BeginInvoke(Action)
    End Sub

#End Region

#Region "Private Helper"

    ''' <summary>
    ''' Outlook ist bereit, wenn es ein aktives Explorer-Fenster gibt.
    ''' </summary>
    Private Function IsOutlookReady() As Boolean
        Dim bolReady As Boolean = False
        Try
            If objOLAddinModule IsNot Nothing AndAlso objOLAddinModule.OutlookApp IsNot Nothing Then
                bolReady = objOLAddinModule.OutlookApp.ActiveExplorer IsNot Nothing
            End If
        Catch
            bolReady = False
        End Try
        Return bolReady
    End Function

    Private Function IsUIThread() As Boolean
        Return objInvoker Is Nothing OrElse Not objInvoker.InvokeRequired
    End Function

    Private Function ShowDialog(ByVal Form As Form) As DialogResult
        Dim objOwner As Form = GetOwner(Form)
        If objOwner IsNot Nothing Then
            Return Form.ShowDialog(objOwner)
        Else
            Return Form.ShowDialog()
        End If
    End Function

    ''' <summary>
    ''' Nicht modale Formulare laufen auf dem UI-Thread, dessen Nachrichtenschleife sie bedient.
    ''' </summary>
    Private Sub ShowModeless(ByVal Form As Form)
        If Not IsUIThread() Then
            objInvoker.Invoke(New Action(Of Form)(AddressOf ShowModeless), Form)
            Return
        End If
        Dim objOwner As Form = GetOwner(Form)
        If objOwner IsNot Nothing Then
            Form.Show(objOwner)
        Else
            Form.Show()
        End If
        Form.Activate()
    End Sub

    ''' <summary>
    ''' Mit "nicht im Vordergrund, aber vor Outlook" (WinTopMost_Off und WinTopMost_IncludeOLMain)
    ''' wird das aktive Outlook-Fenster des UI-Threads Besitzer des Formulars.
    ''' </summary>
    Private Function GetOwner(ByVal Form As Form) As Form
        Dim objOwner As Form = Nothing
        Try
            If IsUIThread() AndAlso objConnector IsNot Nothing AndAlso objConnector.Settings IsNot Nothing Then
                With objConnector.Settings
                    If .WinTopMost_Off AndAlso .WinTopMost_IncludeOLMain Then
                        objOwner = System.Windows.Forms.Form.ActiveForm
                        If objOwner Is Form OrElse (objOwner IsNot Nothing AndAlso objOwner.InvokeRequired) Then objOwner = Nothing
                    End If
                End With
            End If
        Catch
            objOwner = Nothing
        End Try
        Return objOwner
    End Function

    Private Sub Form_Shown(sender As Object, e As EventArgs)
        Dim objForm As Form = TryCast(sender, Form)
        ' Nur Dialoge außerhalb des UI-Threads können hinter Outlook verschwinden.
        If objForm IsNot Nothing AndAlso objForm.Modal AndAlso Not IsUIThread() Then
            SyncLock objLock
                If Not lstOpenDialogs.Contains(objForm) Then lstOpenDialogs.Add(objForm)
            End SyncLock
        End If
    End Sub

    Private Sub Form_VisibleChanged(sender As Object, e As EventArgs)
        Dim objForm As Form = TryCast(sender, Form)
        ' Dialoge werden beim Schließen meist nur verborgen (Hide).
        If objForm IsNot Nothing AndAlso Not objForm.Visible Then
            ' Mono sperrt für einen modalen Dialog alle Fenster (auch Explorer und Inspectoren des UI-Threads) und gibt
            ' sie erst mit FormClosed wieder frei, das nur mit einem DialogResult kommt: ein nur verborgener Dialog
            ' endet daher wie in .NET mit Cancel.
            If objForm.Modal AndAlso objForm.DialogResult = DialogResult.None Then objForm.DialogResult = DialogResult.Cancel
            RemoveOpenDialog(objForm)
        End If
    End Sub

    Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs)
        Dim objForm As Form = TryCast(sender, Form)
        If objForm IsNot Nothing Then RemoveOpenDialog(objForm)
    End Sub

    Private Sub RemoveOpenDialog(ByVal Form As Form)
        SyncLock objLock
            lstOpenDialogs.Remove(Form)
        End SyncLock
    End Sub

#End Region

End Class
