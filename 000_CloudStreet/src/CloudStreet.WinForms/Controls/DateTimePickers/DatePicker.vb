Namespace CloudStreet.WinForms.Controls.DateTimePickers

  ''' <summary>A date picker: a DateTimePicker whose value is a date without time.</summary>
  Public Class DatePicker
    Inherits DateTimePicker

    Public Sub New()
      FormatString = "dd/MM/yyyy"
    End Sub

    Public Overrides Property Value As Date?
      Get
        Dim v = MyBase.Value
        Return If(v.HasValue, v.Value.Date, v)
      End Get
      Set(value As Date?)
        MyBase.Value = If(value.HasValue, value.Value.Date, value)
      End Set
    End Property

  End Class

End Namespace
