' Holds the controls and values for a client price editor screen, which it exposes through
' IFields. The constructor builds every control in one pass: header labels, Close and Save toolbar
' buttons, a client selector and a product selector, and a required quoted-price box. Each
' selector is a label, a text box and a ">>" button. Every control except Close is tagged with the
' "Product Prices" security group. ClientID and ProductID are plain nullable properties that this
' code never links to the selector text boxes.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security
Imports EXT = QUAVIRA.Common.Framework.Extensions
Imports QUAVIRA.Main.Helpers.HTML

Namespace ClientPrice.Editor

  Public Class Fields
    Implements IFields

#Region " Private Members "

    ''' <summary>
    ''' Configuration passed to the constructor; it is ReadOnly, so it cannot be replaced after
    ''' construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " IFields "

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Nullable screen identifier that starts at 3892; callers may overwrite or clear it.
    ''' </summary>
    Public Property AppScreenID() As Integer? = 3892

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

#End Region

#Region " Fields "

    ''' <summary>
    ''' These start as Nothing and are never assigned in this class, so a fresh instance holds no
    ''' price, resale price or reference.
    ''' </summary>
    Public Property ClientPriceID() As Integer? = Nothing
    Public Property ClientResalePrice() As Decimal? = Nothing
    Public Property RefNo As String = Nothing

#End Region

#Region " Selectors "

    Public Property ClientIDSelector_Label As Label

    Public Property ClientIDSelector As NonMaskedTextBox

    Public Property ClientIDSelector_Button As Button

    Public Property ClientID() As Integer?

#End Region

#Region " Inputs "

    Public Property ItemPriceTextBox_Label As Label

    Public Property ItemPriceTextBox As MaskedNumericTextBox(Of Decimal)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

#End Region

#Region " Selectors1 "

    Public Property ProductIDSelector_Label As Label

    Public Property ProductIDSelector As NonMaskedTextBox

    Public Property ProductIDSelector_Button As Button

    Public Property ProductID() As Integer?
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#End Region

#Region " Methods "

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration

#Region " Header "

      ' The caption is fixed to "Add Client Price"; the yellow subtitle gets no caption here.
      HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Add Client Price"}
      HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

#End Region

#Region " Toolbar "

      ' The "&" makes Alt+C and Alt+S the keyboard mnemonics. Neither button takes a default tab
      ' stop. Only Save is a data action with a security group; Close has neither set here.
      MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Product Prices"

#End Region

#Region " Outputs "

      ' The ">>" button is a data action under the same security group as the text box beside it.
      ClientIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
      ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Product Prices"

      ClientIDSelector = New NonMaskedTextBox() With {.IsRequired = True, .Name = "ClientIDSelector"}
      ClientIDSelector.ControlPermissions.SecurityGroup = "Product Prices"
      ' The text box is both IsRequired and ForceDisabled, so the user cannot type a client into
      ' it directly.
      ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ForceDisabled

      ClientIDSelector_Label = New Label() With {.Caption = "Client: *"}
      ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Product Prices"
#End Region

#Region " Inputs "

      ' The range is 0 to 1,000,000,000,000, whose 13 digits match MaxLength 13. The "c2" standard
      ' .NET format shows currency with two decimals, so 1234.5 displays as 1,234.50 with the
      ' culture's symbol and separators.
      ItemPriceTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "ItemPriceTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c2", .Height = 23}
      ItemPriceTextBox.ControlPermissions.SecurityGroup = "Product Prices"
      ' ForceMandatory on the design permission works alongside IsRequired to keep the price
      ' compulsory.
      ItemPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.ForceMandatory

      ItemPriceTextBox_Label = New Label() With {.Caption = "Quoted Price: *"}
      ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Product Prices"

#End Region

#Region " Outputs1 "

      ' The product selector is built exactly like the client selector: a data-action button, a
      ' required ForceDisabled text box and a starred label.
      ProductIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
      ProductIDSelector_Button.ControlPermissions.SecurityGroup = "Product Prices"

      ProductIDSelector = New NonMaskedTextBox() With {.IsRequired = True, .Name = "ProductIDSelector"}
      ProductIDSelector.ControlPermissions.SecurityGroup = "Product Prices"
      ProductIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ForceDisabled

      ProductIDSelector_Label = New Label() With {.Caption = "Product: *"}
      ProductIDSelector_Label.ControlPermissions.SecurityGroup = "Product Prices"
#End Region

    End Sub

#End Region

  End Class

End Namespace
