' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): the inspector window,
' plain WinForms: the item's fields, editable, with Save, Save & Close and Delete. Same docking
' places as the explorer window (see the contract at the top of ExplorerWindow.vb).

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' Shows an item in a plain WinForms form. It has one editor for each property named in
    ''' FieldsOf, plus Body and a read-only list of user properties, and Save writes the editors
    ''' back by reflection. Unlike Outlook's own inspector, whose forms show many more fields and
    ''' pages, only these fields can be viewed or edited here, and user properties cannot be
    ''' changed.
    ''' </summary>
    Public Class InspectorWindow
        Inherits Form

        Private ReadOnly objInspector As Inspector
        Private ReadOnly objItem As StoreItem
        Private ReadOnly pnlRibbon As FlowLayoutPanel = WindowParts.NewRibbon()
        Private ReadOnly pnlLeft As Panel = WindowParts.NewDock(DockStyle.Left)
        Private ReadOnly pnlRight As Panel = WindowParts.NewDock(DockStyle.Right)
        Private ReadOnly pnlTop As Panel = WindowParts.NewDock(DockStyle.Top)
        Private ReadOnly pnlBottom As Panel = WindowParts.NewDock(DockStyle.Bottom)
        Private ReadOnly dicEditors As New Dictionary(Of PropertyInfo, Control)
        Private ReadOnly txtBody As New TextBox With {.Anchor = AnchorStyles.Left Or AnchorStyles.Right, .Multiline = True, .ScrollBars = ScrollBars.Vertical, .AcceptsReturn = True, .Height = 180}
        Private ReadOnly txtUserProperties As New TextBox With {.Anchor = AnchorStyles.Left Or AnchorStyles.Right, .Multiline = True, .ReadOnly = True, .Height = 70, .ScrollBars = ScrollBars.Vertical}

        Friend Sub New(inspector As Inspector)
            objInspector = inspector
            objItem = DirectCast(inspector.CurrentItem, StoreItem)
            Size = New Size(700, 640)

            Dim tlbMain As New ToolStrip
            tlbMain.Items.Add("&Save", Nothing, Sub() SaveItem())
            tlbMain.Items.Add("Save && &Close", Nothing, Sub()
                                                               If SaveItem() Then Close()
                                                           End Sub)
            tlbMain.Items.Add("&Delete", Nothing, Sub() DeleteItem())

            Dim grdFields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .ColumnCount = 2, .Padding = New Padding(6)}
            grdFields.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 200))
            grdFields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            For Each name As String In FieldsOf(objItem)
                Dim prop As PropertyInfo = objItem.GetType.GetProperty(name)
                Dim value As Object = prop.GetValue(objItem, Nothing)
                Dim editor As Control
                If prop.PropertyType Is GetType(Boolean) Then
                    editor = New CheckBox With {.Checked = CBool(value)}
                ElseIf prop.PropertyType.IsEnum Then
                    Dim cmb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
                    cmb.Items.AddRange([Enum].GetNames(prop.PropertyType))
                    cmb.SelectedItem = value.ToString
                    editor = cmb
                ElseIf prop.PropertyType Is GetType(Date) Then
                    editor = New TextBox With {.Text = WindowParts.DateText(CDate(value)), .Width = 250}
                Else
                    editor = New TextBox With {.Text = Convert.ToString(value), .Dock = DockStyle.Fill}
                End If
                grdFields.Controls.Add(New Label With {.Text = name, .AutoSize = True, .Anchor = AnchorStyles.Left})
                grdFields.Controls.Add(editor)
                dicEditors(prop) = editor
            Next
            txtBody.Text = objItem.Body
            grdFields.Controls.Add(New Label With {.Text = "Body", .AutoSize = True, .Anchor = AnchorStyles.Left Or AnchorStyles.Top})
            grdFields.Controls.Add(txtBody)
            grdFields.Controls.Add(New Label With {.Text = "User properties", .AutoSize = True, .Anchor = AnchorStyles.Left Or AnchorStyles.Top})
            grdFields.Controls.Add(txtUserProperties)

            ' The control added last docks outermost.
            Controls.Add(grdFields)
            Controls.Add(pnlLeft)
            Controls.Add(pnlRight)
            Controls.Add(pnlBottom)
            Controls.Add(pnlTop)
            Controls.Add(pnlRibbon)
            Controls.Add(tlbMain)
            ShowState()
        End Sub

        Public ReadOnly Property RibbonPanel As FlowLayoutPanel
            Get
                Return pnlRibbon
            End Get
        End Property

        Public ReadOnly Property LeftDock As Panel
            Get
                Return pnlLeft
            End Get
        End Property

        Public ReadOnly Property RightDock As Panel
            Get
                Return pnlRight
            End Get
        End Property

        Public ReadOnly Property TopDock As Panel
            Get
                Return pnlTop
            End Get
        End Property

        Public ReadOnly Property BottomDock As Panel
            Get
                Return pnlBottom
            End Get
        End Property

        ''' <summary>The fields shown for each kind of item (besides Body).</summary>
        Private Shared Function FieldsOf(item As StoreItem) As String()
            If TypeOf item Is MailItem Then
                Return {"SenderName", "SenderEmailAddress", "To", "CC", "Subject", "ReceivedTime", "SentOn", "Importance", "Sensitivity", "Categories"}
            ElseIf TypeOf item Is ContactItem Then
                Return {"Title", "FirstName", "LastName", "Suffix", "CompanyName", "Department", "JobTitle", "Email1Address", "Email2Address",
                        "BusinessTelephoneNumber", "Business2TelephoneNumber", "MobileTelephoneNumber", "HomeTelephoneNumber", "BusinessFaxNumber",
                        "BusinessAddressStreet", "BusinessAddressPostalCode", "BusinessAddressCity", "BusinessAddressCountry",
                        "HomeAddressStreet", "HomeAddressPostalCode", "HomeAddressCity", "HomeAddressCountry", "WebPage", "Birthday", "Sensitivity", "Categories"}
            ElseIf TypeOf item Is AppointmentItem Then
                Return {"Subject", "Location", "Start", "End", "AllDayEvent", "RequiredAttendees", "OptionalAttendees", "Importance", "Sensitivity", "Categories"}
            ElseIf TypeOf item Is TaskItem Then
                Return {"Subject", "StartDate", "DueDate", "Status", "PercentComplete", "Importance", "Sensitivity", "Categories"}
            End If
            Return {"Subject", "Importance", "Sensitivity", "Categories"}
        End Function

        Private Sub ShowState()
            Dim title As String = If(TypeOf objItem Is ContactItem, DirectCast(objItem, ContactItem).FullName, objItem.Subject)
            Text = If(title.Length = 0, "Untitled", title) & " - " & objItem.GetType.Name & If(objItem.EntryID.Length = 0, " (new)", "")
            txtUserProperties.Text = String.Join(vbCrLf, objItem.UserProperties.Cast(Of UserProperty).Select(Function(p) p.Name & " = " & Convert.ToString(p.Value)))
        End Sub

        ''' <summary>Writes the edited fields to the item and saves it.</summary>
        Private Function SaveItem() As Boolean
            Try
                For Each kvp As KeyValuePair(Of PropertyInfo, Control) In dicEditors
                    Dim prop As PropertyInfo = kvp.Key
                    Dim value As Object
                    If TypeOf kvp.Value Is CheckBox Then
                        value = DirectCast(kvp.Value, CheckBox).Checked
                    ElseIf TypeOf kvp.Value Is ComboBox Then
                        value = [Enum].Parse(prop.PropertyType, CStr(DirectCast(kvp.Value, ComboBox).SelectedItem))
                    ElseIf prop.PropertyType Is GetType(Date) Then
                        value = If(kvp.Value.Text.Trim.Length = 0, StoreItem.NoDate, Date.Parse(kvp.Value.Text, CultureInfo.CurrentCulture))
                    ElseIf prop.PropertyType Is GetType(Integer) Then
                        value = CInt(kvp.Value.Text)
                    Else
                        value = kvp.Value.Text
                    End If
                    If Not Object.Equals(value, prop.GetValue(objItem, Nothing)) Then prop.SetValue(objItem, value, Nothing)
                Next
                If txtBody.Text <> objItem.Body Then objItem.Body = txtBody.Text
                objItem.Save()
                ShowState()
                Return True
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End Try
        End Function

        Private Sub DeleteItem()
            Try
                objItem.Delete()
                Close()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Delete", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        ' Activate is raised when the window is shown (Xvfb without a window manager gives no
        ' activation) and on each activation after a deactivation.
        Private bolActive As Boolean

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            OnActivated(e)
        End Sub

        Protected Overrides Sub OnActivated(e As EventArgs)
            MyBase.OnActivated(e)
            If bolActive Then Return
            bolActive = True
            objInspector.OnActivate()
        End Sub

        Protected Overrides Sub OnDeactivate(e As EventArgs)
            MyBase.OnDeactivate(e)
            bolActive = False
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            MyBase.OnFormClosed(e)
            objInspector.OnClosed()
        End Sub

    End Class

End Namespace
