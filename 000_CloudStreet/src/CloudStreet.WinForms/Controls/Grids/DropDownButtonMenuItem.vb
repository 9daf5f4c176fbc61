Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Controls.Grids

  ''' <summary>
  ''' One item of the menu of a drop-down button column. Choosing it raises the grid's ButtonClick with the
  ''' item's name.
  ''' </summary>
  Public Class DropDownButtonMenuItem

    ''' <param name="name">The name passed to ButtonClick.</param>
    ''' <param name="parentColumnName">The name of the drop-down button column.</param>
    ''' <param name="ruleColumn">A Boolean data column that says per row whether the item works.</param>
    Public Sub New(Optional name As String = Nothing,
                   Optional caption As String = Nothing,
                   Optional image As Image = Nothing,
                   Optional parentColumnName As String = Nothing,
                   Optional securityGroup As String = Nothing,
                   Optional isModal As Boolean = False,
                   Optional isDataAction As Boolean = False,
                   Optional itemType As DropDownButtonMenuItemType = DropDownButtonMenuItemType.Standard,
                   Optional tag As Object = Nothing,
                   Optional ruleColumn As GridColumn = Nothing)
      Me.Name = name
      Me.Caption = caption
      Me.IsDataAction = isDataAction
      Me.RuleColumn = ruleColumn
      ControlPermissions.SecurityGroup = securityGroup
    End Sub

    Public ReadOnly Property ControlPermissions As New ControlPermissions()

    Public ReadOnly Property IsDataAction As Boolean

    Friend ReadOnly Property Name As String
    Friend ReadOnly Property Caption As String
    Friend ReadOnly Property RuleColumn As GridColumn

  End Class

End Namespace
