' Sets up the controls and data values for the delivery check-in editor. The constructor builds
' the header labels, the Close and Save buttons, and two read-only text boxes with their caption
' labels. The Save button, the text boxes and their labels are all placed in the "Deliveries"
' security group. The remaining properties are nullable delivery values for one order line, and
' each starts as Nothing until it is filled in.
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Helpers

Namespace PurchaseOrder_DeliveryCheckIn.Editor
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Stored once from the constructor argument; being ReadOnly, it cannot be replaced after
    ''' construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title gets a fixed caption in white 14pt, while the yellow 12pt subtitle below is
        ' created with no caption, so its text has to be assigned later.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Confirm Order Delivery"}

        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

        Dim newCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close"
        }
        ' Both main buttons are given the same height of 29 and have DefaultTabStop turned off.
        newCancelButton.Height = 29
        newCancelButton.DefaultTabStop = False
        Me.MainCancelButton = newCancelButton

        ' Only the Save button is marked IsDataAction; the Close button is not.
        Dim newSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True, .Caption = "&Save"
        }
        newSaveButton.Height = 29
        newSaveButton.DefaultTabStop = False
        Me.MainSaveButton = newSaveButton
        ' The Close button gets no security group, while Save is tied to "Deliveries" like the
        ' text boxes.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Deliveries"

        Dim newPurchaseOrderNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PurchaseOrderNoTextTextBox"}
        newPurchaseOrderNoTextBox.Height = 23
        Me.PurchaseOrderNoTextTextBox = newPurchaseOrderNoTextBox
        Me.PurchaseOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Deliveries"
        ' The text boxes get a Read_Only design permission, but their labels get only the security
        ' group and no permission type.
        Me.PurchaseOrderNoTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read_Only

        PurchaseOrderNoTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Order No:"}
        PurchaseOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

        Dim newSupplierNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierNameTextBox"}
        newSupplierNameTextBox.Height = 23
        Me.SupplierNameTextBox = newSupplierNameTextBox
        Me.SupplierNameTextBox.ControlPermissions.SecurityGroup = "Deliveries"
        Me.SupplierNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read_Only

        SupplierNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier:"}
        SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

    End Sub

#Region "Header Labels"
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' This label is not created in the constructor, so it stays Nothing until something assigns
    ''' it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Defaults to 303; unlike the three labels above, it has no Implements clause, so it is not
    ''' part of IFields.
    ''' </summary>
    Public Property AppScreenID As Integer? = 303

#End Region

#Region "Control Data Fields"
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Nullable, so a value that was never set (Nothing) can be told apart from a real zero or
    ''' date.
    ''' </summary>
    Public Property DeliveryLocationID As Integer? = Nothing
    Public Property PurchaseOrderID As Integer? = Nothing
    Public Property PurchaseOrderNo As Integer? = Nothing
    Public Property SupplierID As Integer? = Nothing
    Public Property DeliveryFromDate As Date? = Nothing
    Public Property DeliveryQty As Integer? = Nothing
    Public Property DeliveryToDate As Date? = Nothing
    Public Property FaultyQty As Integer? = Nothing
    Public Property NonDeliveryQty As Integer? = Nothing
    Public Property Notes As String = Nothing
    Public Property PurchaseOrderLineID As Integer? = Nothing
    Public Property RejectQty As Integer? = Nothing
    Public Property PurchaseOrderNoTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PurchaseOrderNoTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SupplierNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SupplierNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

End Class

End Namespace
