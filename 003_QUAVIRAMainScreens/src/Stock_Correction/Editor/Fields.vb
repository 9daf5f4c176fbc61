' Builds and holds the Stock Correction editor's controls, along with the key IDs that DataBinder
' fills from the loaded stock row and passes to the save call. The constructor creates the title
' and subtitle labels, the Close and Save buttons, and a caption label plus input for each of six
' data fields. Every data field and caption is placed in the "Stock Control" security group.
' Depot, product, stock location and expected quantity are given a ReadOnly design permission for
' display. Corrected quantity and notes are WriteOnly inputs marked required, with an asterisk in
' their captions.
Namespace Stock_Correction.Editor

    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' All three header labels are required by IFields, but the constructor creates only the
        ''' title and subtitle.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 291  'Default

        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' These IDs are held here rather than in any control. RefreshControls sets ProductID and
        ''' StockLocationID from the cached row and MovementTypeID on first use. Main_Save passes
        ''' all three to the stock correction call and writes the returned value back into
        ''' CurrentStockID.
        ''' </summary>
        Public Property CurrentStockID As Integer? = Nothing
        Public Property ProductID As Integer? = Nothing
        Public Property StockLocationID As Integer? = Nothing
        Public Property MovementTypeID As Integer? = Nothing

        Public Property LocationNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property LocationNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductFullNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductFullNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockLocationNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property StockLocationNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property StockQtyTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property StockQtyTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ActualQtyTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ActualQtyTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            'header panel
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Stock Correction"}
            ' The subtitle gets no caption here, so it shows only what is assigned to it later.
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            Me.MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Only Save is flagged IsDataAction and given the Stock Control security group; Close
            ' has neither.
            Me.MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"


            ' Each display field follows the same pattern: a named text box in Stock Control with
            ' a ReadOnly design permission, then its caption label in the same group.
            ' RefreshControls fills these from the cached row.
            LocationNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LocationNameTextBox", .Height = 23}
            LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            LocationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            LocationNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Depot:"}
            LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ProductFullNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ProductFullNameTextBox", .Height = 23}
            ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            ProductFullNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ProductFullNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Product:"}
            ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            StockLocationNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
            StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            StockLocationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            StockLocationNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Stock Location:"}
            StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ' "n0" shows a whole number with group separators, so an expected quantity of 1234
            ' is shown as 1,234.
            StockQtyTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "StockQtyTextBox", .FormatString = "n0", .Height = 23}
            StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            StockQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            StockQtyTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Expected Qty:"}
            StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ' Corrected Qty is the one editable number: it is required, has MinValue 0 and
            ' MaxLength 28, and uses the same n0 format as the expected quantity. Main_PreSave
            ' reads this MinValue both for the check and for its message, so changing it here
            ' changes both.
            ActualQtyTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ActualQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxLength = 28, .FormatString = "n0", .Height = 23}
            ActualQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            ActualQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.WriteOnly
            ' The trailing asterisk in this caption and in the Notes caption matches IsRequired on
            ' those two inputs.
            ActualQtyTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Corrected Qty: *"}
            ActualQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ' Notes is required, multi-line and capped at 500 characters, and its value goes to
            ' the save call as entered.
            NotesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .IsRequired = True, .MaxLength = 500, .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.WriteOnly
            NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Notes: *"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        End Sub


    End Class

End Namespace
