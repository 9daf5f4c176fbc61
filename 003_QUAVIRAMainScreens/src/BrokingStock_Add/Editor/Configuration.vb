' Hosts the Add Broking Stock dialog. Configuration builds the screen's Fields, DataBinder,
' BusinessLogic, Controller and View, then runs showing, refreshing, key handling and focus.
' Controller attaches control events to BusinessLogic handlers, so it must be built after Fields
' and BusinessLogic exist. DataBinder fills the controls from the spawn parameters and data layer
' lists, checks the quantity before saving and writes the new stock through Movement_StockAdd.
' Initialise runs before ShowScreen. ShowScreen clears the shared SCREENDATA cache items and calls
' Refresh, which reloads controls only when the screen is uninitialised, dirty or its SCREENDATA
' is invalid.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.MovementLogic
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Base

Namespace BrokingStock_Add.Editor

    ''' <summary>
    ''' Screen configuration object; each helper class is constructed with it and reaches the other
    ''' helpers through its Friend properties.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Initialisation"
        Dim _view As View
        Dim _dataBinder As DataBinder
        Dim _businessLogic As BusinessLogic
        Dim _controller As Controller

        ''' <summary>
        ''' False until ShowScreen finishes. While it is False, RefreshControls clears and defaults
        ''' the controls and Refresh never takes its early exit.
        ''' </summary>
        Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Resets abort state and IsInitialised so the screen can be set up again, then builds the
        ''' helpers. Each helper is created only if it does not exist yet, so a repeated call reuses
        ''' the existing objects and their event wiring.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False

            ClearAbortAndClose()
            Me.DialogWidth = 620
            Me.DialogHeight = 342

            Me.ScreenName = "BrokingStock_Add.Editor"
            Me.ScreenTitle = "Add Broking Stock"

            Try

                'Instantiate these classes from within Configuration.Initialise so that they can
                'access the initialised properties within Configuration (ScreenId, IsPreview etc)
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Order matters here: Controller wires events on Fields to BusinessLogic handlers,
                ' so both must already exist when it is created.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)


            Catch sdex As ScreenDataException
                SetAbortAndClose(sdex.ErrorType, sdex.Message, , sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ResultType.UnknownError, , ex)
            Finally
                ' Any construction failure flags the screen to abort, and this reports it to the
                ' main form as a critical error.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies the configured permission to each listed control; MainCancelButton is not in
        ''' this list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
                .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .StockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Typed as Object, so members used on it below, such as AcceptButton, ActiveControl and
        ''' SelectNextControl, are resolved at run time against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen As Object

            Get
                Return Me.DialogForm
            End Get

        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic

            Get
                Return _businessLogic
            End Get

        End Property


        Friend ReadOnly Property DataBinder As DataBinder

            Get
                Return _dataBinder
            End Get

        End Property


        Friend ReadOnly Property Fields As Fields

            Get
                Return CType(_fields, Fields)
            End Get

        End Property


        ''' <summary>
        ''' True only when the focused control is named "CancelButton"; any other name gives False.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean

            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get

        End Property

#End Region

#Region "ShowScreen"


        Public Overrides Sub ShowScreen()

            'Suppress screen events
            WFSV.IsSuppressEvents = True

            'Reset the dependancy chain / initial values
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing
            SCREENDATA.StockLocationIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False


            ' After Initialise, IsInitialised is False here, so this Refresh performs the full
            ' load that applies the spawn-parameter defaults.
            Refresh()

            Screen.AcceptButton = Fields.MainSaveButton.ButtonControl
            Screen.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()

            ' Set last so the Refresh above treated the screen as new; from now on, Refresh skips
            ' reloading while nothing is dirty and SCREENDATA is valid.
            IsInitialised = True

        End Sub

#End Region

#Region "Refresh"

        Public Overrides Sub Refresh()

            Try

                'If initialised and the dataobject is the same, do nothing
                If IsInitialised _
                AndAlso _dataBinder.IsDirty = False _
                AndAlso SCREENDATA.IsValid Then Exit Sub

                ' Reached when the screen is new, DataBinder is dirty or SCREENDATA is invalid.
                ' For example, after a successful Main_Save IsDirty is False, so a refresh with
                ' valid SCREENDATA does nothing.
                _dataBinder.RefreshControls()

                IsContentShowing = True

                ' Permissions are recomputed after the reload because RefreshControls sets the
                ' stock location combo's dependency permission from the chosen location.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.LoadScreen)
                _businessLogic.RefreshState()
                SelectInitialControl()
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch sdex As ScreenDataException
                ' Raised by failed list or client lookups in DataBinder, carrying its own error
                ' type and user message.
                SetAbortAndClose(sdex.ErrorType, sdex.Message, , sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ResultType.UnknownError, , ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

#Region "GetScreenView"

        Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

#End Region

#Region "KeyDown"

        ''' <summary>
        ''' Key presses are passed unchanged to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region "Control and Tabbing"

        ''' <summary>
        ''' Falls back to the first tab stop when no InitialControl is set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()

            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.[Select]()
            Else
                SelectFirstControl()
            End If

        End Sub


        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
            ' Moves focus along tab stops, including controls inside nested containers, and wraps
            ' from the last one back to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself lands on the first tab stop; if that is a text box,
            ' its selection is reset.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub


#End Region


    End Class

    ''' <summary>
    ''' Immutable pair of flags. The constructor writes the backing fields _Add and _Edit directly
    ''' because the read-only auto-properties have no setters.
    ''' </summary>
    Public Structure State
        ReadOnly Property Add As Boolean
        ReadOnly Property Edit As Boolean
        Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub
    End Structure

    Public Class Controller

        Sub New(ByVal config As Configuration)

            With config

                ' Reads Fields and BusinessLogic through config, so both must be assigned before
                ' this constructor runs.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
                AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
                AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.ProductIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductIDComboBox_SelectedValueChanged
                AddHandler .Fields.StockQtyTextBox.TextChanged, AddressOf .BusinessLogic.StockQtyTextBox_TextChanged
                AddHandler .Fields.StockLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared after each full control load and after a successful save; Refresh reloads when
        ''' this is True or the screen data is invalid.
        ''' </summary>
        Property IsDirty As Boolean = False

        Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            IsDirty = False

        End Sub

        Private Sub LoadScreenData()

        End Sub


        ''' <summary>
        ''' Repopulates the controls with events suppressed. On first load it clears the values,
        ''' then fills client, location, product, quantity and stock location from the stored record
        ''' in SCREENDATA.CacheItem or, for a new record on first load, from the spawn parameters.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True
                Try

                'Set default values that need to occur before screen data load (e.g. so that property can be used from within screen data query)
                If Not _cfg.IsInitialised Then
                    .CurrentStockID = Nothing
                    .StockTypeID = Nothing
                    .Notes = Nothing
                    .ClientID = Nothing
                    .LocationIDComboBox.SelectedValue = Nothing
                    .ProductIDComboBox.SelectedValue = Nothing
                    .StockQtyTextBox.Value = Nothing
                    .StockLocationIDComboBox.SelectedValue = Nothing
                End If

                LoadScreenData()
                ' Stops before any list is read if loading has already flagged the screen to
                ' abort, re-enabling events first.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If


                ' Each value below follows one rule. With a CurrentStockID it comes from the
                ' stored record; without one it gets a default only on first load, so later
                ' refreshes keep what the user entered. A new screen, for example, gets
                ' StockTypeID Broking and the spawn ClientID.
                If .CurrentStockID IsNot Nothing Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.STOCKTYPEID, True)
                If .CurrentStockID Is Nothing AndAlso _cfg.IsInitialised = False Then .StockTypeID = Common.DAL.Constants.Enums.StockType.Broking
                ' Together with the next line, this clears Notes on first load whatever
                ' CurrentStockID is, and leaves it unchanged on later loads.
                If .CurrentStockID IsNot Nothing Then If Not _cfg.IsInitialised Then .Notes = Nothing
                If .CurrentStockID Is Nothing Then If Not _cfg.IsInitialised Then .Notes = Nothing
                If .CurrentStockID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.CLIENTID, True)
                If .CurrentStockID Is Nothing AndAlso _cfg.IsInitialised = False Then .ClientID = _cfg.SpawnParameters.ClientID

                ' Must follow the ClientID assignment because the selector text is looked up from
                ' that ID.
                ClientIDSelector_SetDisplayValue()

                ' The first argument is True when no stock record is loaded. The list is fetched
                ' on every full refresh, and a failed result aborts through ScreenDataException.
                SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(.CurrentStockID Is Nothing, False, True, True, False, True, False, False)
                If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM, False, False)
                .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
                If .CurrentStockID IsNot Nothing Then .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.LOCATIONID, True)
                If .CurrentStockID Is Nothing AndAlso _cfg.IsInitialised = False Then .LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID

                ' The product list gets the same new-record flag as the location list and fails
                ' the same way.
                SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(.CurrentStockID Is Nothing, True, Nothing, Nothing)
                If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
                .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTFULLNAME)
                If .CurrentStockID IsNot Nothing Then .ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.PRODUCTID, True)
                If .CurrentStockID Is Nothing AndAlso _cfg.IsInitialised = False Then .ProductIDComboBox.SelectedValue = _cfg.SpawnParameters.ProductID

                If .CurrentStockID IsNot Nothing Then .StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Movement_CurrentStock_Editor.Fields.STOCKQTY, True)

                ' The stock location list depends on the chosen location. If the spawn parameters
                ' give a LocationID, the combo opens enabled and filled with that location's stock
                ' locations; if they give none, it opens disabled and its list is not reloaded.
                If .LocationIDComboBox.SelectedValue IsNot Nothing Then
                    .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                    SCREENDATA.StockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDComboBox.SelectedValue)
                    If Not SCREENDATA.StockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockLocationIDComboBox_CACHEITEM, False, False)
                    .StockLocationIDComboBox.Initialize(SCREENDATA.StockLocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                Else
                    .StockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
                End If
                ' Assigned after the list is built so the stored value can match one of its items.
                If .CurrentStockID IsNot Nothing Then .StockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID, True)

                WFSV.IsSuppressEvents = False

                IsDirty = False

                Finally
                    ' Re-enables events even when a lookup throws, so an exception passed on to
                    ' Refresh does not leave the screen's events switched off.
                    WFSV.IsSuppressEvents = False
                End Try

            End With

        End Sub


        Public Sub SetControlInitialValues()


        End Sub


        ''' <summary>
        ''' Shows the client name for Fields.ClientID, taken from CLIENTNAME in the first row of the
        ''' search result. A missing ID or an empty result clears the selector, and a failed search
        ''' throws ScreenDataException.
        ''' </summary>
        Public Sub ClientIDSelector_SetDisplayValue()

            With _cfg.Fields
                If .ClientID IsNot Nothing Then
                    Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim dt As DataTable = searchResult.Data
                    If IsNotEmpty(dt) Then
                        .ClientIDSelector.Value = dt.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString()
                    Else
                        .ClientIDSelector.Value = Nothing
                    End If
                Else
                    .ClientIDSelector.Value = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' Returns True only when no check fails, and a blank quantity passes. With MinValue 0 and
        ''' a quantity of -2, the user sees "* Actual Qty is less than the minimum value (0)" and
        ''' False is returned. Messages are collected first so that all failures appear in one box.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields
                Dim errorList As New List(Of String)


                ' validate the min value
                If .StockQtyTextBox.Value IsNot Nothing Then
                    If .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then
                        errorList.Add(String.Format("* Actual Qty is less than the minimum value ({0})", .StockQtyTextBox.MinValue))
                    End If
                End If


                ' check for errors and show the user
                If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)

                Return (errorList.Count = 0)
            End With

        End Function

        ''' <summary>
        ''' Sends the current field values to Movement_StockAdd. On success the returned value
        ''' becomes CurrentStockID and IsDirty is cleared. On failure, non-validation errors are
        ''' logged, the user message is shown and False is returned.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields
                Dim result As ProcResult = RENNONOR.DataLayer.Movement_StockAdd.Execute(.ClientID,
                                                                                   .Notes,
                                                                                   .ProductIDComboBox.SelectedValue,
                                                                                   .StockLocationIDComboBox.SelectedValue,
                                                                                   .StockQtyTextBox.Value,
                                                                                   .StockTypeID
                                                                                  )
                If result.Success Then
                    .CurrentStockID = result.ReturnValue
                    IsDirty = False
                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied from the result whether or not the save succeeded.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With

        End Function

    End Class

End Namespace
