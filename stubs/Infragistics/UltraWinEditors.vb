' Stand-in for the third-party WinForms control library, namespace Infragistics.Win.UltraWinEditors: the
' text editor (a TextBox) and the date/time editor (a DateTimePicker whose Value is an Object).

Namespace Infragistics.Win.UltraWinEditors

    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize

        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property UseOsThemes As DefaultableBoolean

        Public Property Scrollbars As ScrollBars
            Get
                Return MyBase.ScrollBars
            End Get
            Set(value As ScrollBars)
                MyBase.ScrollBars = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Date/time editor. MaskInput "{date}", "{time}" or both pick the current culture's patterns.</summary>
    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Implements ISupportInitialize

        Private _maskInput As String = "{date}"

        Public Sub New()
            ApplyMask()
        End Sub

        Public Property MaskInput As String
            Get
                Return _maskInput
            End Get
            Set(value As String)
                _maskInput = If(value, "")
                ApplyMask()
            End Set
        End Property

        Private Sub ApplyMask()
            Dim f As Globalization.DateTimeFormatInfo = Globalization.CultureInfo.CurrentCulture.DateTimeFormat
            Format = DateTimePickerFormat.Custom
            CustomFormat = _maskInput.Replace("{date}", f.ShortDatePattern).Replace("{time}", f.ShortTimePattern)
        End Sub

        ''' <summary>The date shown (a Date); setting Nothing or DBNull leaves the date unchanged.</summary>
        Public Shadows Property Value As Object
            Get
                Return MyBase.Value
            End Get
            Set(value As Object)
                If value Is Nothing OrElse TypeOf value Is DBNull Then Return
                MyBase.Value = CDate(value)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
