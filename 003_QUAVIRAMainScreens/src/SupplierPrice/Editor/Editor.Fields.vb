' Creates and holds the controls of the supplier price editor: header labels, the close, save and
' delete buttons, and an input control with a caption label for each edited value. The constructor
' sets fonts, captions, numeric limits, display formats and security settings in one pass. Nearly
' every data control and label joins the "Supplier Prices" security group, so permission checks on
' that group govern them together. ProductFullName, ProductID and SupplierPriceID are plain values
' rather than controls, and they carry the record being edited.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Framework


Namespace SupplierPrice.Editor
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Set once in the constructor from the caller's configuration, and ReadOnly, so it cannot be
  ''' replaced afterwards.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Header Controls "
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region " Screen Constants "
  Public Property AppScreenID As Integer? = 4768
#End Region

#Region " Standard Fields "
  Public Property MainSaveButton As Button
  Public Property MainCancelButton As Button
  Public Property MainDeleteButton As Button
  ''' <summary>
  ''' These three start as Nothing and the constructor does not fill them, so they stay empty until
  ''' other code assigns them.
  ''' </summary>
  Public Property ProductFullName As String = Nothing
  Public Property ProductID As Integer? = Nothing
  Public Property SupplierPriceID As Integer? = Nothing
#End Region

#Region " Editing Controls "

  Public Property BatchPriceTextBox_Label As Label
  Public Property BatchPriceTextBox As MaskedNumericTextBox(Of Decimal)
  Public Property BatchSizeTextBox_Label As Label
  Public Property BatchSizeTextBox As MaskedNumericTextBox(Of Integer)
  Public Property StockTypeIDComboBox_Label As Label
  Public Property StockTypeIDComboBox As ComboBox
  Public Property SupplierIDComboBox_Label As Label
  Public Property SupplierIDComboBox As ComboBox
  Public Property ProductVolumeTextBox_Label As Label
  Public Property ProductVolumeTextBox As MaskedNumericTextBox(Of Decimal)
  Public Property SupplierQuoteIDComboBox_Label As Label
  Public Property SupplierQuoteIDComboBox As ComboBox
  Public Property CurrencyCodeTextBox As NonMaskedTextBox
#End Region


  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration

#Region " Header Controls "
    HeaderPanelTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(14, False, False),
        .ForeColor = Color.White,
        .Caption = "Supplier Price"
      }
    ' The subtitle gets no caption here, so it stays blank until a caption is assigned.
    HeaderPanelSubTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(12, False, False),
        .ForeColor = Color.Yellow
      }
#End Region

#Region " Standard Fields "
    ' Close is given no security group and no IsDataAction flag here, unlike Save and Delete.
    MainCancelButton = New Button With {
        .Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False
      }

    ' IsDataAction marks Save and Delete as acting on the record. Both are put in the Supplier
    ' Prices security group on the statements that follow them.
    MainSaveButton = New Button With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False
      }
    MainSaveButton.ControlPermissions.SecurityGroup = "Supplier Prices"

    MainDeleteButton = New Button With {
        .IsDataAction = True,
        .Caption = "&Delete",
        .Height = 29,
        .DefaultTabStop = False
      }
    MainDeleteButton.ControlPermissions.SecurityGroup = "Supplier Prices"
#End Region

#Region " Editing Controls "
    ' MaxLength 13 matches the 13 digits of the MaxValue 1000000000000. Format n4 shows four
    ' decimals, so 12.5 displays as 12.5000 with the culture's group separators.
    BatchPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {
        .Name = "BatchPriceTextBox",
        .IsRequired = True,
        .MinValue = 0D,
        .MaxValue = 1000000000000D,
        .MaxLength = 13,
        .FormatString = "n4",
        .Height = 23
      }
    BatchPriceTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    ' ReadOnly is the design permission type for most editing controls, while the volume and
    ' currency boxes below use Hidden instead.
    BatchPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ' The trailing " *" marks a required field and matches IsRequired on the box. Only the case
    ' price, case size and supplier quote captions carry it.
    BatchPriceTextBox_Label = New Label With {
        .Caption = "Case Price:" & " *"
      }
    BatchPriceTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

    ' The cap of 2000000000 sits below Int32.MaxValue (2147483647). MaxLength 10 fits those ten
    ' digits, and n0 shows 1234 as 1,234 in an English culture.
    BatchSizeTextBox = New MaskedNumericTextBox(Of Integer) With {
        .Name = "BatchSizeTextBox",
        .IsRequired = True,
        .MinValue = 0D,
        .MaxValue = 2000000000D,
        .MaxLength = 10,
        .FormatString = "n0",
        .Height = 23
      }
    BatchSizeTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    BatchSizeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    BatchSizeTextBox_Label = New Label With {
        .Caption = "Case Size:" & " *"
      }
    BatchSizeTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

    ' The stock type and supplier combos are not required, so their labels lack the asterisk. No
    ' items are loaded into them here.
    StockTypeIDComboBox = New ComboBox With {
        .Name = "StockTypeIDComboBox",
        .Height = 23
        }
    StockTypeIDComboBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    StockTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    StockTypeIDComboBox_Label = New Label With {
        .Caption = "Stock Type:"
      }
    StockTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

    SupplierIDComboBox = New ComboBox With {
        .Name = "SupplierIDComboBox",
        .Height = 23
      }
    SupplierIDComboBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    SupplierIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    SupplierIDComboBox_Label = New Label With {
        .Caption = "Supplier:"
      }
    SupplierIDComboBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"


    ' This box has no minimum, maximum or required flag. Format g3 keeps three significant digits,
    ' so 1.2345 displays as 1.23.
    ProductVolumeTextBox = New MaskedNumericTextBox(Of Decimal) With {
        .Name = "ProductVolumeTextBox",
        .FormatString = "g3",
        .Height = 23
      }
    ProductVolumeTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    ProductVolumeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
    ProductVolumeTextBox_Label = New Label With {
        .Caption = "Volume" & " (l):"
      }
    ProductVolumeTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"


    ' This is the only combo marked IsRequired, which pairs with the asterisk on its label.
    SupplierQuoteIDComboBox = New ComboBox With {
        .Name = "SupplierQuoteIDComboBox",
        .IsRequired = True,
        .Height = 23
      }
    SupplierQuoteIDComboBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    SupplierQuoteIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    SupplierQuoteIDComboBox_Label = New Label With {
        .Caption = "Supplier Quote:" & " *"
      }
    SupplierQuoteIDComboBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

    ' This box has no caption label and gets a Hidden design permission, like the volume box. As a
    ' NonMaskedTextBox it applies no numeric format.
    CurrencyCodeTextBox = New NonMaskedTextBox With {
        .Name = "CurrencyCodeTextBox",
        .Height = 23
    }
    CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
    CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
#End Region

  End Sub

End Class
End Namespace
