' Holds the export screen's controls and filter values: header labels, Save and Close buttons, a
' read-only progress box with its label, and six nullable main-tab filter IDs. The constructor
' only creates and styles the controls. Configuration, DataBinder and Controller read and change
' them afterwards, so Initialise creates this object before the others.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Constants

Namespace ExcelExport_SupplierPrice.Editor

Public Class Fields
  Implements CloudStreet.WinForms.Interfaces.IFields

#Region " Declarations "

  Private ReadOnly _cfg As Configuration

#End Region

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

  ''' <summary>
  ''' Fixed screen ID for this screen.
  ''' </summary>
  Public Property AppScreenID As Integer? = 3966


#Region " Main Tab "

#Region " Screen Buttons "

  Public Property MainSaveButton As Button

  Public Property MainCancelButton As Button

#End Region

#Region " Screen Tab Filters "
  ''' <summary>
  ''' The six filters are cleared in ShowScreen, then DataBinder fills them from spawn parameters on
  ''' the first refresh.
  ''' </summary>
  Public Property Main_SupplierIDFilter As Integer?


  Public Property Main_SupplierQuoteIDFilter As Integer?


  Public Property Main_ProductTypeIDFilter As Integer?


  Public Property Main_ProductIDFilter As Integer?


  Public Property Main_StockTypeIDFilter As Integer?


  Public Property Main_ProducerIDFilter As Integer?

#End Region

#Region " Screen Controls "

#Region " Unbound "

  Public Property ExportProgressTextBox_Label As Label

  Public Property ExportProgressTextBox As NonMaskedTextBox

#End Region

#Region " Bound "

#End Region

#End Region

#End Region

#Region " Constructor "

  Public Sub New(configuration As Configuration)

    _cfg = configuration

#Region " Screen Buttons "

    HeaderPanelTitleLabel = New Label() With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "Export Supplier Prices"
    }

    ' The subtitle gets no caption here.
    HeaderPanelSubTitleLabel = New Label() With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow
    }


    ' The name "CancelButton" is what Configuration.IsCancelButtonActive checks.
    MainCancelButton = New Button() With {
      .Name = "CancelButton",
      .Caption = "&Close",
      .Height = 29,
      .DefaultTabStop = False
    }


    ' Both button captions are replaced in ShowScreen.
    MainSaveButton = New Button() With {
      .IsDataAction = True,
      .Caption = "&Save",
      .Height = 29,
      .DefaultTabStop = False
    }
    ' The same security group is used for the button, box and label; ApplyInitialPermissions
    ' applies them.
    MainSaveButton.ControlPermissions.SecurityGroup = "Supplier Prices"


#End Region

#Region " Screen Controls "

#Region " Unbound "


    ExportProgressTextBox = New NonMaskedTextBox() With {
      .Name = "ExportProgressTextBox",
      .Height = 23
    }
    ExportProgressTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    ' A read-only design permission keeps this box display-only; DataBinder clears its value on
    ' the first refresh.
    ExportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ExportProgressTextBox_Label = New Label() With {
          .Caption = "Price Rows Exported:"
        }
    ExportProgressTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"


#End Region

#Region " Bound "


#End Region

#End Region

  End Sub

#End Region


End Class

End Namespace
