Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Forms
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Main.Screens.SalesOrder_Generate.Editor
Imports QUAVIRA.Common.DAL.Types

Namespace SalesOrder_Generate.Editor
  ''' <summary>
  ''' Wires control events to BusinessLogic handlers. It reads Fields and BusinessLogic in its
  ''' constructor, so Configuration must create both before it.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Each call attaches handlers once, so creating a second Controller on the same Configuration
    ''' would make every event run its BusinessLogic method twice.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        ' Save and Cancel clicks go straight to BusinessLogic; the Controller itself does no work
        ' when they fire.
        AddHandler .Fields.MainSaveButton.Click,
          AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click,
          AddressOf .BusinessLogic.CancelButton_Click

        ' TextChanged fires on every change to the text, including keystrokes and values set from
        ' code, so this handler runs on partial input too.
        AddHandler .Fields.ClientIDSelector.TextChanged,
          AddressOf .BusinessLogic.ClientIDSelector_TextChanged
        ' The selector's button has its own Click handler, separate from the text-change path.
        AddHandler .Fields.ClientIDSelector_Button.Click,
          AddressOf .BusinessLogic.ClientIDSelectorButton_Click

        ' SelectedValueChanged can also fire when a value is set from code, such as while the
        ' combo boxes are being filled, not only on user choice.
        AddHandler .Fields.SaleByUIDComboBox.SelectedValueChanged,
          AddressOf .BusinessLogic.SaleByUIDComboBox_SelectedValueChanged
        AddHandler .Fields.DispatchLocationIDComboBox.SelectedValueChanged,
          AddressOf .BusinessLogic.DispatchLocationIDComboBox_SelectedValueChanged
        AddHandler .Fields.SaleLocationIDComboBox.SelectedValueChanged,
          AddressOf .BusinessLogic.SaleLocationIDComboBox_SelectedValueChanged

        'EVENTS-END'
      End With
    End Sub

  End Class
End Namespace
