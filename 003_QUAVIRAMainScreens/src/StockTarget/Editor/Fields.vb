' Builds the depot stock target editor's controls once, in the constructor, and exposes them as
' properties for a screen to lay out and bind. The constructor creates the header labels, three
' action buttons, and a caption label for each numeric or combo input. Every input, its label, and
' the Save and Delete buttons are put in the "Stock Control" security group. Inputs are marked
' either Visible or ReadOnly as their design permission. Nullable properties for the record's keys
' and state start empty and are set from outside the class.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers

Namespace StockTarget.Editor
''' <summary>
''' Holds no logic beyond construction: after New returns, every control property except
''' HeaderPanelUserInfoLabel refers to a configured control, and that one stays Nothing until
''' assigned from outside.
''' </summary>
Public Class Fields
    Implements IFields

    ' Private properties
    Private ReadOnly _cfg As Configuration

    ' Public properties

    ' Labels
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ' Fields
    Public Property AppScreenID As Integer? = 3996
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
    ''' <summary>
    ''' These nullable values start as Nothing so that "not loaded yet" can be told apart from a
    ''' real 0 or False.
    ''' </summary>
    Public Property PrevDefaultStockLocationID As Integer? = Nothing
    ''' <summary>
    ''' Long? rather than Integer?, so it can hold values beyond the Integer range.
    ''' </summary>
    Public Property RowVersionID As Long? = Nothing
    Public Property StockTargetID As Integer? = Nothing
    Public Property IsMoveStock As Boolean? = Nothing
    Public Property DaysSinceLastSaleTextBox_Label As Label
    Public Property DaysSinceLastSaleTextBox As MaskedNumericTextBox(Of Integer)
    Public Property Last90DaySalesQtyTextBox_Label As Label
    Public Property Last90DaySalesQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property LocationIDComboBox_Label As Label
    Public Property LocationIDComboBox As ComboBox
    Public Property MaxQtyTextBox_Label As Label
    Public Property MaxQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property MinQtyTextBox_Label As Label
    Public Property MinQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property ProductIDComboBox_Label As Label
    Public Property ProductIDComboBox As ComboBox
    Public Property SalesDaysTextBox_Label As Label
    Public Property SalesDaysTextBox As MaskedNumericTextBox(Of Integer)
    Public Property StockQtyTextBox_Label As Label
    Public Property StockQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property DefaultStockLocationIDComboBox_Label As Label
    Public Property DefaultStockLocationIDComboBox As ComboBox

    ' Constructor
    Public Sub New(
        configuration As Configuration
    )
        ' Stored before any control is built, although the control setup below reads nothing from
        ' it.
        Me._cfg = configuration

        ' Labels
        Me.HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Depot Stock Target"
        }
        ' Given a font and colour but no caption, so it shows nothing until a caption is assigned.
        Me.HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Fields
        Me.MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Save and Delete are both marked IsDataAction and later put in "Stock Control". Neither
        ' gets a Name here.
        Me.MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"
        Me.MainDeleteButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29,
            .DefaultTabStop = False
        }
        Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Stock Control"
        ' Integer-typed with no MinValue or MaxValue set, so only the control's own defaults limit
        ' it, unlike the Min and Max quantity boxes.
        Me.DaysSinceLastSaleTextBox = New MaskedNumericTextBox(Of Integer) With {
            .Name = "DaysSinceLastSaleTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        Me.DaysSinceLastSaleTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ' The four sales and stock figure boxes get Visible as their design permission type. The
        ' five editable choices (depot, product, min, max, default location) get ReadOnly instead.
        Me.DaysSinceLastSaleTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
        ' Labels get a security group but no DesignPermissionType. That matches the pattern used
        ' for every caption label in this constructor.
        Me.DaysSinceLastSaleTextBox_Label = New Label With {
            .Caption = "Days Since Last Sale:"
        }
        Me.DaysSinceLastSaleTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' "n0" shows a whole number with group separators, so 1234 shows as 1,234.
        Me.Last90DaySalesQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "Last90DaySalesQtyTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        Me.Last90DaySalesQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        Me.Last90DaySalesQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
        Me.Last90DaySalesQtyTextBox_Label = New Label With {
            .Caption = "Last 90 Days Sales:"
        }
        Me.Last90DaySalesQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' IsRequired here goes with the "*" in the label caption. Product is the only other
        ' required input, and Default Stock Location has neither.
        Me.LocationIDComboBox = New ComboBox With {
            .Name = "LocationIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        Me.LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        Me.LocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.LocationIDComboBox_Label = New Label With {
            .Caption = "Depot: *"
        }
        Me.LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Bounded to 0 through 100,000,000,000. With the "n0" format the upper bound shows as
        ' 100,000,000,000, which is 15 characters and fits well within MaxLength 28.
        Me.MaxQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "MaxQtyTextBox",
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n0",
            .Height = 23
        }
        Me.MaxQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        Me.MaxQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.MaxQtyTextBox_Label = New Label With {
            .Caption = "Max Target Qty:"
        }
        Me.MaxQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Uses the same bounds and length as MaxQtyTextBox. Nothing in this constructor relates
        ' Trigger Qty to Max Target Qty, so any ordering between them is left to other code.
        Me.MinQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "MinQtyTextBox",
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n0",
            .Height = 23
        }
        Me.MinQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        Me.MinQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.MinQtyTextBox_Label = New Label With {
            .Caption = "Trigger Qty:"
        }
        Me.MinQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        Me.ProductIDComboBox = New ComboBox With {
            .Name = "ProductIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        Me.ProductIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        Me.ProductIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.ProductIDComboBox_Label = New Label With {
            .Caption = "Product: *"
        }
        Me.ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Integer-typed like DaysSinceLastSaleTextBox. The two Decimal boxes above and below it
        ' can hold fractional quantities, even though "n0" displays them rounded to whole numbers.
        Me.SalesDaysTextBox = New MaskedNumericTextBox(Of Integer) With {
            .Name = "SalesDaysTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        Me.SalesDaysTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        Me.SalesDaysTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
        Me.SalesDaysTextBox_Label = New Label With {
            .Caption = "Sales Days In Stock:"
        }
        Me.SalesDaysTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Decimal like the quantity targets, but it has no MinValue or MaxValue, so negative stock
        ' figures are not excluded by this setup.
        Me.StockQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "StockQtyTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        Me.StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        Me.StockQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
        Me.StockQtyTextBox_Label = New Label With {
            .Caption = "Depot Stock:"
        }
        Me.StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Unlike the depot and product combos it is not marked IsRequired, so an empty selection
        ' is allowed. Its label accordingly carries no "*".
        Me.DefaultStockLocationIDComboBox = New ComboBox With {
            .Name = "DefaultStockLocationIDComboBox",
            .Height = 23
        }
        Me.DefaultStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        ' ReadOnly like the other selection inputs. PrevDefaultStockLocationID is a separate
        ' nullable property that this combo does not touch.
        Me.DefaultStockLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.DefaultStockLocationIDComboBox_Label = New Label With {
            .Caption = "Default Stock Location:"
        }
        Me.DefaultStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"


    End Sub
End Class
End Namespace
