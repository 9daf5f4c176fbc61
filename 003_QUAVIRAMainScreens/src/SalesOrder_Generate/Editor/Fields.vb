' Defines the controls and values for a sales order generation screen, a module holding cache
' entries for the screen's data and its three combo boxes, and the parameters a caller passes when
' opening the screen. The Fields constructor builds the controls up front and puts the client,
' sale-by and depot controls plus the Save button in the "Sales" security group.
' SCREENDATA.IsValid checks the main cache entry and then each combo box entry in turn, clearing
' the first one found missing or expired. SpawnParameters marks that a caller supplied a value
' once ClientID is set to a number.
Option Strict On
Option Explicit On
Option Infer On

Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Imports QUAVIRA.Common.DAL.Interfaces
Imports QUAVIRA.Common.DAL.Framework

Imports QUAVIRA.Common.DAL.Framework.SharedTypesV1


Namespace SalesOrder_Generate.Editor

    Public Class Fields : Implements IFields


        Private ReadOnly _cfg As Configuration
        Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            ' The title gets a fixed caption, while the subtitle is created without one.
            ' HeaderPanelUserInfoLabel is not created here, so it stays Nothing until assigned.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Generate Sales Order"}
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Only the Save button is marked as a data action and placed in the "Sales" group.
            ' Neither button is a default tab stop.
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
            ' The client is chosen through a required text box plus a ">>" button. The numeric
            ' ClientID is held in its own property and is not tied to the text box by this class.
            ClientIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"
            ClientIDSelector = New NonMaskedTextBox With {.IsRequired = True, .Name = "ClientIDSelector"}
            ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
            ' The client selector uses HideOnly as its design permission type, whereas the three
            ' combo boxes below use DisableOnly.
            ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.HideOnly
            ClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client: *"}
            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Each combo box follows the same pattern: required, height 23, in the "Sales" group,
            ' with a label whose asterisk matches IsRequired.
            SaleByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SaleByUIDComboBox", .IsRequired = True, .Height = 23}
            SaleByUIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            SaleByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DisableOnly
            SaleByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sale By: *"}
            SaleByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            DispatchLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DispatchLocationIDComboBox", .IsRequired = True, .Height = 23}
            DispatchLocationIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            DispatchLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DisableOnly
            DispatchLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Pickup Depot: *"}
            DispatchLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            SaleLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SaleLocationIDComboBox", .IsRequired = True, .Height = 23}
            SaleLocationIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            SaleLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DisableOnly
            SaleLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sale Depot: *"}
            SaleLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

        End Sub


        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Each instance starts with this screen identifier, and it can be overwritten afterwards.
        ''' </summary>
        Public Property AppScreenID As Integer? = 348


        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button


        ''' <summary>
        ''' Stays Nothing until something assigns an order id.
        ''' </summary>
        Public Property SalesOrderID As Integer? = Nothing


        ''' <summary>
        ''' These are two independent nullable flags. Nothing here keeps them opposite, so both can
        ''' be Nothing or both can be set.
        ''' </summary>
        Public Property IsNotWWAgency As Boolean? = Nothing
        Public Property IsWWAgency As Boolean? = Nothing


        Public Property ClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientIDSelector As NonMaskedTextBox
        Public Property ClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientID As Integer?


        Public Property SaleByUIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleByUIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox


        Public Property DispatchLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DispatchLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox


        Public Property SaleLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    End Class


    ''' <summary>
    ''' Module members are shared across the application, so every instance of the screen reads and
    ''' clears the same cache entries.
    ''' </summary>
    Module SCREENDATA

        Public Property CacheItem As CacheItem

        Public Property SaleByUIDComboBox_CACHEITEM As CacheItem
        Public Property DispatchLocationIDComboBox_CACHEITEM As CacheItem
        Public Property SaleLocationIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean

            ' With no main entry the screen data is never valid, and the combo box entries are not
            ' checked.
            If CacheItem Is Nothing Then Return False

            ' Or evaluates both sides, so the expiry is compared even when the cache lookup
            ' already failed. Because of <=, an entry whose ExpiryDateTime equals Date.Now counts
            ' as expired and is cleared.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' Combo box entries are optional: a Nothing entry skips its check. Checks run in order
            ' and return at the first failure, so a stale entry further down stays set until a
            ' later call reaches it.
            If SaleByUIDComboBox_CACHEITEM IsNot Nothing AndAlso
                (QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(SaleByUIDComboBox_CACHEITEM.CacheItemID) = False Or SaleByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                SaleByUIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' The dispatch and sale depot entries are both checked against the same
            ' Location_SimpleList cache.
            If DispatchLocationIDComboBox_CACHEITEM IsNot Nothing AndAlso
                (QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(DispatchLocationIDComboBox_CACHEITEM.CacheItemID) = False Or DispatchLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                DispatchLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If SaleLocationIDComboBox_CACHEITEM IsNot Nothing AndAlso
                (QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(SaleLocationIDComboBox_CACHEITEM.CacheItemID) = False Or SaleLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                SaleLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' Reached only when the main entry is live and every combo box entry is either Nothing
            ' or live.
            Return True
        End Function

    End Module


    ''' <summary>
    ''' Implements parameters for the current screen.
    ''' </summary>
    Public Class SpawnParameters : Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Both flags start False, and this class sets only HasSpawnCallValue, through the ClientID
        ''' setter.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Public Property ClientID() As Integer?
            Get
                Return _ClientID
            End Get
            Set(ByVal value As Integer?)
                _ClientID = value

                ' Assigning Nothing never resets the flag. For example, setting ClientID to 5 and
                ' then to Nothing leaves ClientID as Nothing but HasSpawnCallValue still True.
                If value.HasValue Then HasSpawnCallValue = True ' parameters passed, sets has value property
            End Set
        End Property

    End Class

End Namespace
