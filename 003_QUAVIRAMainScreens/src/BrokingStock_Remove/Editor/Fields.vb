' Builds the editor's header labels, Save and Close buttons and caption-labelled text boxes. It
' also holds the nullable keys that DataBinder fills from the loaded row and passes to the save
' call. Each field text box and its label is placed in the "Stock Control" security group. The
' descriptive name boxes are marked VisibleOnly, while the reason and quantity boxes are Enabled.
' DataBinder reads and writes these controls through the shared Configuration.
Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Interfaces
Namespace BrokingStock_Remove.Editor
  Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' The three header labels satisfy IFields. Only the title and subtitle are created in this
    ''' class, so HeaderPanelUserInfoLabel is not assigned here.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 320

    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button


    ''' <summary>
    ''' These keys have no controls. RefreshControls fills them from the cached row, and Main_Save
    ''' sends ClientID, ProductID, StockLocationID and StockTypeID to the scrap procedure, then
    ''' overwrites CurrentStockID with its return value.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property CurrentStockID As Integer? = Nothing
    Public Property ProductID As Integer? = Nothing
    Public Property StockLocationID As Integer? = Nothing
    Public Property StockTypeID As Integer? = Nothing

    ''' <summary>
    ''' Each text box is paired with a label holding its caption. A trailing asterisk in a caption
    ''' marks a box created with IsRequired.
    ''' </summary>
    Public Property ClientNameTextBox_Label As Controls.Labels.Label
    Public Property ClientNameTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property LocationNameTextBox_Label As Controls.Labels.Label
    Public Property LocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property NotesTextBox_Label As Controls.Labels.Label
    Public Property NotesTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property ProductFullNameTextBox_Label As Controls.Labels.Label
    Public Property ProductFullNameTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property StockLocationNameTextBox_Label As Controls.Labels.Label
    Public Property StockLocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox
    Public Property StockQtyTextBox_Label As Controls.Labels.Label
    Public Property StockQtyTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration

      ' The title caption is fixed, while the subtitle gets a font and colour but no caption here.
      HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Remove Broking Stock"}
      HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

      ' Neither button is a default tab stop. Only Save is a data action and restricted to the
      ' Stock Control group.
      MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

      ' The name boxes receive values only from the loaded row in RefreshControls and are marked
      ' VisibleOnly.
      ClientNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
      ClientNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
      ClientNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.VisibleOnly
      Me.ClientNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Client:"}
      Me.ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
      LocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "LocationNameTextBox", .Height = 23}
      LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
      LocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.VisibleOnly
      Me.LocationNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Depot:"}
      Me.LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
      ' The reason is required, multi-line and capped at 500 characters. It is saved as the notes
      ' argument of the scrap call.
      NotesTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .IsRequired = True, .MaxLength = 500, .IsMultiLine = True, .Height = 23}
      NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
      NotesTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Enabled
      Me.NotesTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Reason: *"}
      Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
      ProductFullNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "ProductFullNameTextBox", .Height = 23}
      ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
      ProductFullNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.VisibleOnly
      Me.ProductFullNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Product:"}
      Me.ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
      StockLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
      StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
      StockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.VisibleOnly
      Me.StockLocationNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Stock Location:"}
      Me.StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
      ' Quantity must lie between 0 and 100000000000, and MinValue is also checked by
      ' Main_PreSave. Format n0 shows whole numbers with group separators, so 1234567 displays as
      ' 1,234,567 in an English culture.
      StockQtyTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "StockQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000, .MaxLength = 28, .FormatString = "n0", .Height = 23}
      StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
      StockQtyTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Enabled
      Me.StockQtyTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Qty: *"}
      Me.StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
    End Sub
  End Class
End Namespace
