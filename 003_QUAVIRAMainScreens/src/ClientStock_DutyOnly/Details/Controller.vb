' Wires the grid's ButtonClick event to the business logic handler, so Fields and BusinessLogic
' must exist before construction.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace ClientStock_DutyOnly.Details
  Public Class Controller
    Public Sub New(config As Configuration)
      With config

        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

      End With
    End Sub
  End Class
End Namespace
