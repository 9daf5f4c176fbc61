' Sets up a purchase order editor dialog built from cooperating parts. Configuration owns one
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, hands each of them this
' configuration, and lets them reach one another through its properties. Initialise creates those
' parts once. ShowScreen then clears the cached combo box items, calls Refresh and records the
' initial control values, and only after that marks the screen initialised. Refresh reloads data
' when needed, runs the post-initialise custom step on the first pass, and refreshes permissions
' and state through BusinessLogic; Controller connects control events to BusinessLogic handlers,
' and State bundles five Boolean conditions.
Option Explicit On
Option Infer On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports Theme = CloudStreet.WinForms.Constants.ThemeColours
Imports Layout = CloudStreet.WinForms.Constants.Layout

Namespace PurchaseOrder.Editor

  ''' <summary>
  ''' Central object of the screen: the other parts receive it in their constructors and reach each
  ''' other through its Friend properties, so it has to create them in dependency order.
  ''' </summary>
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration


    ''' <summary>
    ''' The View
    ''' </summary>
    Private _view As View

    ''' <summary>
    ''' The data binder
    ''' </summary>
    Private _dataBinder As DataBinder

    ''' <summary>
    ''' The business logic
    ''' </summary>
    Private _businessLogic As BusinessLogic

    ''' <summary>
    ''' The controller
    ''' </summary>
    Private _controller As Controller

    ''' <summary>
    ''' The legacy custom methods
    ''' </summary>
    Private _customMethods As CustomMethods


    ''' <summary>
    ''' Whether the current screen data has been initialised
    ''' </summary>
    ''' <value>Boolean</value>
    Public Property IsInitialised() As Boolean = False


    ''' <summary>
    ''' The spawn parameters for this screen
    ''' </summary>
    Public Property SpawnParameters() As SpawnParameters


    ''' <summary>
    ''' The result of running a legacy custom method
    ''' </summary>
    ''' <value>Common.Structures.ICustomMethodResult</value>
    Friend Property CustomMethodResult() As Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' Whether the screen is being closed when saved
    ''' </summary>
    Friend Property IsCloseOnSave() As Boolean = True
    ''' <summary>
    ''' Whether the screen is being reset when saved
    ''' </summary>
    Friend Property IsResetOnSave() As Boolean = False


    ''' <summary>
    ''' The screen
    ''' </summary>
    ''' <value>Configuration.DialogForm</value>
    Friend ReadOnly Property Screen As Object
      Get
        ' Typed as Object, so members called on it, such as ActiveControl and SelectNextControl,
        ' are bound at run time against the dialog form.
        Return DialogForm
      End Get

    End Property


    ''' <summary>
    ''' The business logic
    ''' </summary>
    ''' <value>BusinessLogic</value>
    Friend ReadOnly Property [BusinessLogic] As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    ''' <summary>
    ''' The data binder
    ''' </summary>
    ''' <value>DataBinder</value>
    Friend ReadOnly Property [DataBinder] As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    ''' <summary>
    ''' The fields
    ''' </summary>
    Friend ReadOnly Property [Fields] As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Whether the cancel button is active
    ''' </summary>
    ''' <value>Boolean</value>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Compares the name of the focused control with the fixed text "CancelButton", so it is
        ' True only when a control with exactly that name holds focus.
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' The legacy custom methods
    ''' </summary>
    ''' <value>CustomMethods</value>
    Friend ReadOnly Property [CustomMethods] As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property


    ''' -------------------------------------------------------------------------------------------------
    ''' 
    ''' <summary>
    '''   Initialise the screen
    ''' </summary>
    ''' 
    ''' <exception cref="Common.Structures.ScreenDataException"></exception>
    ''' 
    ''' -------------------------------------------------------------------------------------------------
    Public Overrides Sub Initialise( _
      ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

      ' The incoming interface is cast to the screen's own SpawnParameters type. This happens
      ' before the Try block, so a failed cast is not turned into an abort.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Reset so that the first Refresh after this call reloads the controls and runs
      ' PostInitialise; ShowScreen sets it back to True.
      IsInitialised = False

      ' Cleared here so that the Finally block below reacts only to an abort raised during this
      ' call.
      ClearAbortAndClose()

      DialogWidth = 620
      DialogHeight = 458

      ScreenName = "PurchaseOrder.Editor"
      ScreenTitle = "Add New Purchase Order"


      Try

        ' Each part is created only if it is missing, so calling Initialise again reuses the
        ' existing parts and the Controller constructor, which attaches the event handlers, runs
        ' just once. The order matters: Controller reads Fields and BusinessLogic from this
        ' configuration, so both must exist before it is built.
        If _fields Is Nothing Then _fields = New Fields(Me)

        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

        If _controller Is Nothing Then _controller = New Controller(Me)

        If _view Is Nothing Then _view = New View(Me)


        '''''''''''''''''''
        '' Initialise data
        '''''''''''''''''''

        _customMethods.Initialise()


      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own error type, technical message, parameter text and
        ' user message, and each is passed on separately, with no exception object.
        SetAbortAndClose( _
            CInt(ex.ErrorType), ex.Message, Nothing, _
            ex.ParameterText, ex.UserErrorMessage, Nothing)


      Catch ex As Exception
        ' Any other exception is passed as the exception object itself, under the generic
        ' Exception error type.
        SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)


      Finally
        ' Runs whether or not an exception was caught; when an abort was recorded, it reports a
        ' critical error to the main form with a source path and the method name "Initialise".
        If IsAbortAndClose Then _
            MainForm.ScreenCriticalError(Me, _
                            Nothing, _
                            "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrder\PurchaseOrder.Editor\Configuration.vb", _
                            "Initialise")

      End Try

    End Sub

    ''' <summary>
    ''' Applies each control's configured permission type, one call per control, to every editable
    ''' field, its label, the supplier selector's button and the save button.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      Dim screenFields As Fields = Fields

      screenFields.InBondDeliveryCheckBox.ControlPermissions.ApplyPermissionType()
      screenFields.InBondDeliveryCheckBox_Label.ControlPermissions.ApplyPermissionType()
      screenFields.PurchaseByUIDComboBox.ControlPermissions.ApplyPermissionType()
      screenFields.PurchaseByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      screenFields.ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
      screenFields.ScheduledDeliveryDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      screenFields.StockTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      screenFields.StockTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      screenFields.SupplierIDSelector.ControlPermissions.ApplyPermissionType()
      screenFields.SupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
      screenFields.SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
      screenFields.GenerateItemsCheckBox.ControlPermissions.ApplyPermissionType()
      screenFields.GenerateItemsCheckBox_Label.ControlPermissions.ApplyPermissionType()
      screenFields.CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
      screenFields.CurrencyCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
      screenFields.DeliveryLocationIDComboBox.ControlPermissions.ApplyPermissionType()
      screenFields.DeliveryLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      screenFields.SupplierQuoteIDComboBox.ControlPermissions.ApplyPermissionType()
      screenFields.SupplierQuoteIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      screenFields.MainSaveButton.ControlPermissions.ApplyPermissionType()

      ' Only clears the local reference; the Fields object held by the configuration is left as it
      ' is.
      screenFields = Nothing

    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' 
    ''' <summary>
    '''   Show the screen
    ''' </summary>
    ''' 
    ''' -------------------------------------------------------------------------------------------------
    Public Overrides Sub ShowScreen()

      ' The suppress flag is on only while the cached items are cleared. It is switched off again
      ' before Refresh, so events raised while controls are refreshed and initial values are set
      ' are not suppressed.
      WFSV.IsSuppressEvents = True

      ' Reset the cache item
      SCREENDATA.CacheItem = Nothing

      ' The per-combo-box cache items are cleared along with the general one, once for each of the
      ' four combo boxes on the screen.
      SCREENDATA.PurchaseByUIDComboBox_CACHEITEM = Nothing
      SCREENDATA.StockTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM = Nothing
      SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = Nothing


      WFSV.IsSuppressEvents = False

      ' Reset the data and set the default values
      Refresh()


      ' Set the default accept and cancel buttons
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      ' Makes the save and cancel buttons answer the form's Enter and Escape keys, which is what
      ' AcceptButton and CancelButton do in Windows Forms.
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl


      ' Set the initial values
      DataBinder.SetControlInitialValues()

      ' Set last, so the Refresh call above still sees IsInitialised as False and takes its
      ' first-load path.
      IsInitialised = True

    End Sub

    ''' -------------------------------------------------------------------------------------------------
    ''' 
    ''' <summary>
    '''   Refresh the screen data and re-set all the initial values
    ''' </summary>
    ''' 
    ''' -------------------------------------------------------------------------------------------------
    Public Overrides Sub Refresh()

      ' Controls are reloaded on the first load, when the data binder reports unsaved changes, or
      ' when SCREENDATA reports itself invalid. For example, an initialised, clean screen with
      ' valid data skips RefreshControls. Errors are recorded through SetAbortAndClose and
      ' reported from the Finally block, as in Initialise.
      Try

        ''''''''''''''''''''''
        '' Refresh screen data
        ''''''''''''''''''''''

        If Not IsInitialised _
            OrElse _dataBinder.IsDirty _
            OrElse Not SCREENDATA.IsValid() Then _
                _dataBinder.RefreshControls()


        ''''''''''''''''''''''
        '' Set display to ON
        ''''''''''''''''''''''

        IsContentShowing = True


        ' First-load path only: once the first ShowScreen has set IsInitialised, later Refresh
        ' calls skip PostInitialise.
        If Not IsInitialised Then

          ''''''''''''''''''''''''''''''''''''''
          '' Add any custom functionality here
          '' before the business logic executes
          ''''''''''''''''''''''''''''''''''''''

          CustomMethodResult = _customMethods.PostInitialise()

          ' A result that carries a message is thrown as a ScreenDataException built from that
          ' result. The Catch below turns it into an abort, so the remaining steps of this Refresh
          ' are skipped.
          If CustomMethodResult.HasMessage Then _
              Throw New Common.Structures.ScreenDataException(CustomMethodResult)

        End If


        ''''''''''''''''''''''''''''''
        '' Refresh Controls Permission
        ''''''''''''''''''''''''''''''

        _businessLogic.Main_RefreshControlPermissions( _
            CloudStreet.WinForms.Constants.UserInteractionType.ScreenLoading, Nothing)


        ''''''''''''''''''''''
        '' Refresh screen state
        ''''''''''''''''''''''

        _businessLogic.RefreshState()

        ' Runs on every Refresh, not only the first, and after RefreshState, so focus is placed
        ' again each time the screen is refreshed.
        SelectInitialControl()


        ''''''''''''''''''''''''''''
        '' Refresh the menu item count
        ''''''''''''''''''''''''''''

        If Common.Helpers.RENNONOR.IsRefreshMenuCount Then _
            MainForm.RefreshMenuItems()


      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose( _
            CInt(ex.ErrorType), ex.Message, Nothing, _
            ex.ParameterText, ex.UserErrorMessage, Nothing)


      Catch ex As Exception
        SetAbortAndClose(ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)


      Finally
        ' Same reporting as in Initialise, tagged with the method name "Refresh".
        If IsAbortAndClose Then _
            MainForm.ScreenCriticalError(Me, _
                            Nothing, _
                            "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\PurchaseOrder\PurchaseOrder.Editor\Configuration.vb", _
                            "Refresh")

      End Try

    End Sub


    ''' ------------------------------------------------------------------------------------------------- 
    ''' <summary>
    '''   Get the screen layout panel
    ''' </summary>
    ''' <returns>The screen layout panel</returns>
    ''' -------------------------------------------------------------------------------------------------
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      ' Builds the layout through the View part. _view exists only after Initialise, so this
      ' depends on Initialise having run first.
      Return _view.CreateScreen()
    End Function


    ''' -------------------------------------------------------------------------------------------------
    ''' 
    ''' <summary>
    '''   The key down is handled here
    ''' </summary>
    ''' 
    ''' -------------------------------------------------------------------------------------------------
    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

      ' Key handling is forwarded unchanged to BusinessLogic.
      _businessLogic.KeyDown(key)

    End Sub


    ''' ------------------------------------------------------------------------------------------------- 
    ''' <summary>
    '''   Select the initial control
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Overrides Sub SelectInitialControl()

      ' When an initial control has been set, it is both focused and selected; otherwise focus
      ' falls to the first tab stop.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()

        InitialControl.Select()

      Else
        SelectFirstControl()

      End If

    End Sub

    ''' ------------------------------------------------------------------------------------------------- 
    ''' <summary>
    '''   Get the control tab index number
    ''' </summary>
    ''' <param name="currentControl">The current control</param>
    ''' <param name="isForward">Is tab forward</param>
    ''' -------------------------------------------------------------------------------------------------
    Friend Sub SelectNextControl( _
        ByVal currentControl As System.Windows.Forms.Control, _
        ByVal isForward As Boolean)

      ' tabStopOnly skips controls whose TabStop is False, and nested includes children of
      ' container controls. wrap returns to the start after the last control, so tabbing forward
      ' past the final field lands on the first one.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    ''' ------------------------------------------------------------------------------------------------- 
    ''' <summary>
    '''   Select the first control on the screen
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Friend Sub SelectFirstControl()

      ' Passing the form itself as the starting control makes the search begin before its first
      ' child, so the first tab stop in tab order is selected.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' Select first control is always a next control on any screen
      If TypeOf Screen.ActiveControl Is Controls.TextBoxes.NonMaskedTextBox Then
        ' When that control is a NonMaskedTextBox, its text selection is reset after it gains
        ' focus.
        CType(Screen.ActiveControl, Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If

    End Sub

  End Class


  ''' <summary>
  ''' Immutable set of five Boolean conditions. Values are set only through the constructor and
  ''' exposed through read-only properties, and the default parameterless form of a structure leaves
  ''' all five False.
  ''' </summary>
  Public Structure State

    Private _Add, _
            _Edit, _
            _NotGenerateItems, _
            _StockTypeID_BondedAndIsNotInBondDelivery, _
            _StockTypeID_NotBonded As Boolean


    Public ReadOnly Property Add() As Boolean
      Get
        Return _Add
      End Get
    End Property

    Public ReadOnly Property Edit() As Boolean
      Get
        Return _Edit
      End Get
    End Property

    Public ReadOnly Property NotGenerateItems() As Boolean
      Get
        Return _NotGenerateItems
      End Get
    End Property

    Public ReadOnly Property StockTypeID_BondedAndIsNotInBondDelivery() As Boolean
      Get
        Return _StockTypeID_BondedAndIsNotInBondDelivery
      End Get
    End Property

    Public ReadOnly Property StockTypeID_NotBonded() As Boolean
      Get
        Return _StockTypeID_NotBonded
      End Get
    End Property

    ''' <summary>
    ''' Arguments map one to one, in order, onto the backing fields. All five share the Boolean
    ''' type, so positional callers must keep this order, because a swap would not be caught by the
    ''' compiler.
    ''' </summary>
    Public Sub New( _
      ByVal Add As Boolean, _
      ByVal Edit As Boolean, _
      ByVal NotGenerateItems As Boolean, _
      ByVal StockTypeID_BondedAndIsNotInBondDelivery As Boolean, _
      ByVal StockTypeID_NotBonded As Boolean)

      Me._Add = Add
      Me._Edit = Edit
      Me._NotGenerateItems = NotGenerateItems
      Me._StockTypeID_BondedAndIsNotInBondDelivery = StockTypeID_BondedAndIsNotInBondDelivery
      Me._StockTypeID_NotBonded = StockTypeID_NotBonded

    End Sub

  End Structure

  ''' <summary>
  ''' Connects control events to BusinessLogic handlers in its constructor. It keeps no reference to
  ''' the configuration, so those subscriptions are its only effect.
  ''' </summary>
  Public Class Controller

    ''' -------------------------------------------------------------------------------------------------
    ''' 
    ''' <summary>
    '''   Set the screen events
    ''' </summary>
    ''' 
    ''' <param name="config">The screen configuration</param>
    ''' 
    ''' -------------------------------------------------------------------------------------------------
    Public Sub New(ByVal config As QUAVIRA.Main.Screens.PurchaseOrder.Editor.Configuration)

      ' Both .Fields and .BusinessLogic must already exist, which Initialise ensures by building
      ' them before the Controller. Each AddHandler adds a separate subscription, so constructing
      ' a second Controller over the same fields would make every handler run twice per event.
      With config

        '''''''''''''''''''''''
        '' Initialise field events
        '''''''''''''''''''''''

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.InBondDeliveryCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.InBondDeliveryCheckBox_ToggleStateChanged
        ' Combo boxes are wired on SelectedValueChanged, check boxes on ToggleStateChanged and the
        ' date picker on ValueChanged.
        AddHandler .Fields.PurchaseByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PurchaseByUIDComboBox_SelectedValueChanged
        AddHandler .Fields.ScheduledDeliveryDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateDatePicker_ValueChanged
        AddHandler .Fields.StockTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDComboBox_SelectedValueChanged
        ' The supplier selector is handled on two events: TextChanged on its text part and Click
        ' on its separate button.
        AddHandler .Fields.SupplierIDSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDSelector_TextChanged
        AddHandler .Fields.SupplierIDSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDSelectorButton_Click
        AddHandler .Fields.GenerateItemsCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.GenerateItemsCheckBox_ToggleStateChanged
        AddHandler .Fields.DeliveryLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryLocationIDComboBox_SelectedValueChanged
        AddHandler .Fields.SupplierQuoteIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierQuoteIDComboBox_SelectedValueChanged

      End With

    End Sub

  End Class

End Namespace
