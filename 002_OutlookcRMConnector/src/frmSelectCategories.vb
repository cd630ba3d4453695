' Shows a dialog listing the categories that GetcRMCategories returns for a type as checkable grid
' rows, with rows pre-checked when they are named in the old or default Outlook category string.
' DisplayCategories fills the grid first. Button3 or GetCurrentSelection then copies the checked
' rows into strCategorySIDs and OLCategories_new and hides the form, so callers read the results
' from those public fields afterwards.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Public Class frmSelectCategories
    ''' <summary>
    ''' Holds the SIDs of checked rows in grid order; it is set to Nothing when a forced selection
    ''' is refused.
    ''' </summary>
    Public strCategorySIDs As String() = Nothing
    Public OLCategories_new As String = String.Empty
    Public OLCategories_old As String = String.Empty
    Public OLCategories_default As String = String.Empty
    ''' <summary>
    ''' Set by DisplayCategories; when True, Button3 will not close the dialog while no row is
    ''' checked.
    ''' </summary>
    Private bolForced As Boolean = False

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Sprachänderungen?
        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed

        ' Initialisierung
        Language_Changed()


    End Sub

    Private Sub frmSelectCategories_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Unsubscribes so the shared language event no longer calls into a disposed form.
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub

    Private Sub Language_Changed()
        Me.Text = modLanguage.GetCultureString("000203") ' Kategoriezuordnung
        Button3.Text = modLanguage.GetCultureString("000101")

    End Sub

    Private Sub frmSelectCategories_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Me.BackColor = objOLAddinModule.ThemeBackColor

    End Sub

    Private Delegate Sub delegateDisplayCategories(ByVal Type As Integer, ByVal Message As String, ByVal Forced As Boolean)
    Public Sub DisplayCategories(ByVal Type As Integer, ByVal Message As String, ByVal Forced As Boolean)
        ' Marshals calls from other threads onto the form's UI thread and re-enters this method
        ' there.
        If Me.InvokeRequired = True Then
            Dim d As New delegateDisplayCategories(AddressOf DisplayCategories)
            Me.Invoke(d, New Object() {Type, Message, Forced})
        Else

            ' Formularpositionen aus Datei lesen
            objConnector.Settings.Form_SetPosition(Me, "")

            bolForced = Forced

            UltraLabel1.Text = Message

            ' Wraps the list in separators and removes spaces after them, so each name can be
            ' matched whole; with a separator of ";", "A; B" becomes ";A;B;". The old list takes
            ' priority over the default.
            If OLCategories_old.Length > 0 Then
                OLCategories_default = strListSep & OLCategories_old.Replace(strListSep & " ", strListSep) & strListSep
            ElseIf OLCategories_default.Length > 0 Then
                OLCategories_default = strListSep & OLCategories_default.Replace(strListSep & " ", strListSep) & strListSep
            End If

            Dim aryCategories As String(,)
            aryCategories = GetcRMCategories(Type)
            If aryCategories IsNot Nothing Then
                If aryCategories.Length > 0 Then
                    ' Walks the second dimension, where row 0 holds the SID and row 1 the category
                    ' name.
                    For index = aryCategories.GetLowerBound(1) To aryCategories.GetUpperBound(1)
                        Dim bolSetValue As Boolean = False

                        If OLCategories_default.Length > 0 Then
                            ' Searching for the name with separators on both sides prevents
                            ' partial hits, so "Sales" does not match ";Presales;".
                            If OLCategories_default.IndexOf(strListSep & aryCategories(1, index) & strListSep) > -1 Then
                                bolSetValue = True
                            End If
                        End If

                        ' Row values go in the order checked flag, category name, SID.
                        Dim Values() = {bolSetValue,
                                        aryCategories(1, index),
                                        aryCategories(0, index)
                                        }
                        UltraDataSource1.Rows.Add(Values)

                    Next
                    UltraGrid1.DisplayLayout.Bands(0).Columns("Category").SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
                End If
            End If
        End If

    End Sub

    Public Sub GetCurrentSelection()
        Dim i As Integer = 0
        For Each GridRow As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Rows
            ' Appends to whatever OLCategories_new already holds, joining names with the separator
            ' plus a space.
            If GridRow.Cells("Check").Value = True Then
                If i = 0 Then
                    ReDim strCategorySIDs(i)
                Else
                    ' Grows the array by one slot per checked row, keeping earlier SIDs.
                    ReDim Preserve strCategorySIDs(i)
                End If
                strCategorySIDs(i) = GridRow.Cells("SID").Value
                OLCategories_new += strListSep & " " & GridRow.Cells("Category").Value
                i += 1
            End If
        Next

        If OLCategories_new.StartsWith(strListSep & " ") Then
            ' Drops the first two characters, which are the leading separator and space when
            ' strListSep is a single character.
            OLCategories_new = OLCategories_new.Substring(2)
        End If

        Me.Hide()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim i As Integer = 0
        Button3.Focus()
        For Each GridRow As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Rows
            If GridRow.Cells("Check").Value = True Then
                If i = 0 Then
                    ReDim strCategorySIDs(i)
                Else
                    ReDim Preserve strCategorySIDs(i)
                End If
                strCategorySIDs(i) = GridRow.Cells("SID").Value
                OLCategories_new += strListSep & " " & GridRow.Cells("Category").Value
                i += 1
            End If
        Next

        '' Wenn erzwungen, darf man nicht den Dialog mit 'OK' verlassen, ohne vorher eine Kategorie zu zuweisen
        If bolForced = True AndAlso i = 0 AndAlso UltraGrid1.Rows.Count > 0 Then
            ' Clears the partial results and keeps the dialog open, because the method exits
            ' before hiding.
            strCategorySIDs = Nothing
            OLCategories_new = ""
            MyMsgBox(modLanguage.GetCultureString("000204"), vbExclamation + vbOKOnly + vbSystemModal, modLanguage.GetCultureString("000205"))
            Exit Sub
        ElseIf OLCategories_new.StartsWith(strListSep & " ") Then
            OLCategories_new = OLCategories_new.Substring(2)
        End If

        ' Formularpositionen in Datei sichern
        objConnector.Settings.Form_SavePosition(Me, "")

        ' Hides rather than closes, so the caller can still read the public result fields.
        Me.Hide()

    End Sub

End Class
