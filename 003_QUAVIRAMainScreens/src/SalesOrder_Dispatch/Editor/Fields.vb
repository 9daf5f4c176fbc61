' Holds the dispatch screen's values and builds its controls. The constructor creates the header
' labels, the Close and Save buttons, and the client and order-number text boxes with their
' captions. It puts the Save button and both boxes and their labels into the "Stock Control"
' security group. DataBinder.RefreshControls clears the value properties on first load, seeds
' SalesOrderID from the spawn parameters, and fills ClientID and both text boxes from the cached
' sales order. Main_Save passes DispatchQty, IsSaleProcess, Notes, SalesOrderID and
' SalesOrderLineID to the stock dispatch call.
Namespace SalesOrder_Dispatch.Editor
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

#Region "Membership"
    'Hides the CloudStreet.WinForms.Interfaces.Fields.HeaderPanelTitleLabel functionality, to enable your own customization
    Public Shadows Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    'Hides the CloudStreet.WinForms.Interfaces.Fields.HeaderPanelSubTitleLabel functionality, to enable your own customization
    Public Shadows Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    'Hides the CloudStreet.WinForms.Interfaces.Fields.HeaderPanelUserInfoLabel functionality, to enable your own customization
    Public Shadows Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    'Hides the CloudStreet.WinForms.Interfaces.Fields.AppScreenID functionality, to enable your own customization
    Public Shadows Property AppScreenID As Integer? = 314

    'Hides the CloudStreet.WinForms.Interfaces.Fields.MainSaveButton functionality, to enable your own customization
    Public Shadows Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button

    'Hides the CloudStreet.WinForms.Interfaces.Fields.MainCancelButton functionality, to enable your own customization
    Public Shadows Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Taken from the cached sales order row by RefreshControls, and only when SalesOrderID has a
    ''' value.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    ''' <summary>
    ''' Decides whether RefreshControls loads a sales order into SCREENDATA; after a successful save
    ''' it is replaced with the dispatch call's return value.
    ''' </summary>
    Public Property SalesOrderID As Integer? = Nothing
    ''' <summary>
    ''' Goes in as the first argument of the dispatch call in Main_Save.
    ''' </summary>
    Public Property DispatchQty As Integer? = Nothing
    ''' <summary>
    ''' Nullable, but RefreshControls sets it to False on first load, before Main_Save turns it into
    ''' a plain Boolean with CBool.
    ''' </summary>
    Public Property IsSaleProcess As Boolean? = Nothing
    Public Property Notes As String = Nothing
    Public Property SalesOrderLineID As Integer? = Nothing

    Public Property ClientNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Shows the ClientName column of the cached order; it is cleared to Nothing on first load.
    ''' </summary>
    Public Property ClientNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property SalesOrderNoTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Shows the SalesOrderNoText column of the cached order, filled the same way as the client
    ''' box.
    ''' </summary>
    Public Property SalesOrderNoTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)

        ' -- set our fields configuration
        _cfg = configuration

        ' -- First we instantiate the screen's controls
        ' We set their Font, Color, etc, to those
        ' that are custom for this specific form

        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Confirm Order Dispatch"}

        ' No caption is set here, unlike the title label.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .DefaultTabStop = False}

        MainCancelButton.Height = 29

        ' Flagged as a data action, unlike the Close button, and limited to the Stock Control
        ' group a few lines below.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .DefaultTabStop = False}

        MainSaveButton.Height = 29

        MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

        ClientNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ClientNameTextBox"}

        ClientNameTextBox.Height = 23

        ClientNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"

        ClientNameTextBox.ControlPermissions.DesignPermissionType = Global.CloudStreet.WinForms.Security.PermissionType.Administrator

        ClientNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Client:"}

        ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        SalesOrderNoTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SalesOrderNoTextTextBox"}

        SalesOrderNoTextTextBox.Height = 23

        SalesOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Stock Control"

        SalesOrderNoTextTextBox.ControlPermissions.DesignPermissionType = Global.CloudStreet.WinForms.Security.PermissionType.Administrator

        SalesOrderNoTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Order No:"}

        SalesOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

    End Sub

#End Region


End Class
End Namespace
