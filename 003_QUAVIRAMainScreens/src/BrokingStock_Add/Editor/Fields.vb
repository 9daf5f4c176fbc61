' Builds the controls and values of the Add Broking Stock editor in one constructor call: header
' labels, Save and Close buttons, and a labelled input for client, depot, product, quantity and
' stock location. Each input control gets its name, size and required flag, then joins the "Stock
' Control" security group so its permissions are set together. The header labels and the Close
' button are given no group. Nullable properties beside the controls hold the record's IDs and
' notes, and each of these starts as Nothing.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Security


Namespace BrokingStock_Add.Editor

  Public Class Fields
    Implements IFields


    ' -- Lordatra Fields -----------------------------------------------------------------------------------------------------------------------------------
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor creates the title and subtitle labels but not this one, so it is Nothing
    ''' after construction until something assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable like the record fields below, but it starts at 318 rather than Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 318

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    ' -- User Defined Fields -------------------------------------------------------------------------------------------------------------------------------
    Public Property [CurrentStockID] As Integer? = Nothing
    Public Property [StockTypeID] As Integer? = Nothing
    Public Property [Notes] As String = Nothing

    Public Property [ClientIDSelector_Label] As Label
    Public Property [ClientIDSelector] As NonMaskedTextBox
    Public Property [ClientIDSelector_Button] As Button
    ''' <summary>
    ''' Holds the chosen client as a number, apart from the text shown in ClientIDSelector; nothing
    ''' in this class keeps the two in step.
    ''' </summary>
    Public Property [ClientID] As Integer?
    Public Property [LocationIDComboBox_Label] As Label
    Public Property [LocationIDComboBox] As ComboBox
    Public Property [ProductIDComboBox_Label] As Label
    Public Property [ProductIDComboBox] As ComboBox
    Public Property [StockQtyTextBox_Label] As Label
    Public Property [StockQtyTextBox] As MaskedNumericTextBox(Of Decimal)
    Public Property [StockLocationIDComboBox_Label] As Label
    Public Property [StockLocationIDComboBox] As ComboBox

    ' -- structors ------------------------------------------------------------------------------------------------------------------------------------------
    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration

      ' -- Header --
      HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False),
                                                .ForeColor = Color.White,
                                                .Caption = "Add Broking Stock"}
      ' The subtitle gets a font and a yellow colour, but no caption is set here, unlike the
      ' title.
      HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False),
                                                   .ForeColor = Color.Yellow}

      ' Unlike Save, the Close button gets no security group, and it is the only button given a
      ' Name.
      MainCancelButton = New Button() With {.Name = "CancelButton",
                                            .Caption = "&Close",
                                            .Height = 29,
                                            .DefaultTabStop = False}
      ' IsDataAction is set on Save and on the ">>" client button, but not on Close.
      MainSaveButton = New Button() With {.IsDataAction = True,
                                          .Caption = "&Save",
                                          .Height = 29,
                                          .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

      ClientIDSelector_Button = New Button() With {.Caption = ">>",
                                                   .IsDataAction = True}
      ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Stock Control"

      ' The client box is the only input whose design permission is NoAccess; the combo boxes and
      ' the quantity box are given FullAccess.
      ClientIDSelector = New NonMaskedTextBox() With {.IsRequired = True,
                                                      .Name = "ClientIDSelector"}
      ClientIDSelector.ControlPermissions.SecurityGroup = "Stock Control"
      ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

      ' A caption ending in an asterisk matches the IsRequired flag on its paired control; all
      ' five inputs are required.
      ClientIDSelector_Label = New Label() With {.Caption = "Client: *"}
      ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Stock Control"

      ' This combo box is captioned Depot; StockLocationIDComboBox further down is a separate
      ' Stock Location choice.
      LocationIDComboBox = New ComboBox() With {.Name = "LocationIDComboBox",
                                                .IsRequired = True,
                                                .Height = 23}
      LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
      LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

      LocationIDComboBox_Label = New Label() With {.Caption = "Depot: *"}
      LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

      ProductIDComboBox = New ComboBox() With {.Name = "ProductIDComboBox",
                                                .IsRequired = True,
                                                .Height = 23}
      ProductIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
      ProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
      ProductIDComboBox_Label = New Label() With {.Caption = "Product: *"}
      ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

      ' The quantity is a Decimal limited to 0 through 100,000,000,000, with at most 28 typed
      ' characters. Format n0 shows group separators and no decimal places, so in an English
      ' culture 1234567 shows as 1,234,567 and 12.6 shows as 13.
      StockQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "StockQtyTextBox",
                                                          .IsRequired = True,
                                                          .MinValue = 0D,
                                                          .MaxValue = 100000000000D,
                                                          .MaxLength = 28,
                                                          .FormatString = "n0",
                                                          .Height = 23}
      StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
      StockQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess
      StockQtyTextBox_Label = New Label() With {.Caption = "Actual Qty: *"}
      StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

      StockLocationIDComboBox = New ComboBox() With {.Name = "StockLocationIDComboBox",
                                                .IsRequired = True,
                                                .Height = 23}
      StockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
      StockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

      StockLocationIDComboBox_Label = New Label() With {.Caption = "Stock Location: *"}
      StockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

    End Sub


  End Class

End Namespace
