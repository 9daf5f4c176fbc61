' Runs an editor dialog for adding a bonded stock pick list. Configuration builds and owns the
' screen's collaborators, and each of them receives the Configuration so they can reach one
' another through its properties. ShowScreen clears the cached screen data and calls Refresh.
' Refresh has DataBinder.RefreshControls fill the controls, either from the loaded record or from
' the spawn parameters, and then applies permissions and state through BusinessLogic.
' DataBinder.Main_Save sends the control values to the data layer. The shared
' WFSV.IsSuppressEvents flag is held True while controls are filled, so change handlers do not run
' against partly loaded data.
Option Explicit On
Option Infer Off

Imports System

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Validations
Imports QUAVIRA.Common.DAL.Silos

Namespace BondedPickList.Editor


#Region "   Configuration"

    ''' <summary>
    ''' Holds the screen's lifecycle entry points (Initialise, ShowScreen, Refresh) and the
    ''' collaborators that the other classes reach through the Friend properties below.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "       Properties & Variables"

        ''' <summary>
        ''' These are created only when Nothing in Initialise, so a repeated Initialise reuses the
        ''' same instances and the Controller's event handlers are wired only once.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Stays False until ShowScreen finishes its first fill. RefreshControls reads it to decide
        ''' whether to clear the controls and apply spawn-parameter defaults, so those defaults are
        ''' applied only on the first fill.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Holds the result of the latest custom method call so the caller can check it for a
        ''' message to show.
        ''' </summary>
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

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
                ' Casts the base-class fields object to this screen's Fields type. It returns
                ' Nothing until Initialise has created it.
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Screen is typed Object, so this name comparison against the active control is
                ' late-bound.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            ' The incoming parameters must be this screen's SpawnParameters type, because the cast
            ' runs before the Try block.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False
            Me.ClearAbortAndClose

            ' Set the dialog width and height
            Me.DialogWidth = 620
            Me.DialogHeight = 516

            ' Set the screen name
            Me.ScreenName = "BondedPickList.Editor"
            Me.ScreenTitle = "Add Bonded Stock Pick List"

            Try
                ' The order matters. Controller's constructor reads Fields and builds delegates on
                ' BusinessLogic members, so both must already exist, or AddressOf would bind to
                ' Nothing.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                '  Custom, one time initialise
                _customMethods.Initialise

            Catch ex As ScreenDataException
                ' A ScreenDataException brings its own error type, parameter text and user
                ' message, and these are passed straight through.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded with the fixed error code 19 and the exception
                ' itself.
                Me.SetAbortAndClose(19, , ex)
            Finally
                ' The Finally block reports to the main form whenever the abort flag ended up set,
                ' whichever path set it.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies each control's configured permission type to the input, its label and, for the
        ''' client selector, its button. The cancel button is not included, only the save button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                ' BondedPickListTypeID
                .BondedPickListTypeIDComboBox.ControlPermissions.ApplyPermissionType
                .BondedPickListTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType

                ' ClientID
                .ClientIDSelector.ControlPermissions.ApplyPermissionType
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType

                ' FromLocationID
                .FromLocationIDComboBox.ControlPermissions.ApplyPermissionType
                .FromLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType

                ' Notes
                .NotesTextBox.ControlPermissions.ApplyPermissionType
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType

                ' ToLocationID
                .ToLocationIDComboBox.ControlPermissions.ApplyPermissionType
                .ToLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType

                ' RelatedBondedPickListSubtitleText
                .RelatedBondedPickListSubtitleTextTextBox.ControlPermissions.ApplyPermissionType
                .RelatedBondedPickListSubtitleTextTextBox_Label.ControlPermissions.ApplyPermissionType

                ' Save button
                .MainSaveButton.ControlPermissions.ApplyPermissionType

            End With

        End Sub

#Region "       Initialise the screen data"

        Public Overrides Sub ShowScreen()

            ' Init the settings
            WFSV.IsSuppressEvents = True
            ' Clearing the record cache and the three drop-down caches makes RefreshControls load
            ' them again.
            SCREENDATA.CacheItem = Nothing
            ' Drop down cacheItems
            SCREENDATA.BondedPickListTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.FromLocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ToLocationIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False


            ' Set all the control values
            Me.Refresh

            '  Set the Accept and Cancel buttons
            CType(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            CType(Me.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

            '  So we can suppress a lot of things on screen load
            Me.DataBinder.SetControlInitialValues
            ' Only from here on do later refreshes keep the current values of a new list instead
            ' of reapplying spawn parameters.
            Me.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                ' Controls are refilled unless the screen is initialised, clean and valid. For
                ' example, if it is initialised and IsDirty is False, nothing is refilled; if it
                ' is initialised and IsDirty is True, RefreshControls runs and resets IsDirty to
                ' False.
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls

                ' Permissions and state are refreshed after the controls are filled, because both
                ' depend on the values just set.
                Me.IsContentShowing = True

                '  Set control enabled/disabled state
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.PopulateControl)

                ' check the state
                _businessLogic.RefreshState

                '  User select the first control
                SelectInitialControl()

                ' When RENNONOR.IsRefreshMenuCount is set, the main form's menu items are
                ' refreshed as well.
                If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems
            Catch ex As ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(19, , ex)
            Finally
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            ' The layout itself is built by View.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            ' Key presses are forwarded untouched to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' If InitialControl is set it takes focus; otherwise the first tab stop on the screen
            ' does.
            If Me.InitialControl Is Nothing Then
                ' Select the first control
                SelectFirstControl()
            Else
                Me.InitialControl.Focus
                Me.InitialControl.Select()
            End If
        End Sub

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            With Screen
                ' The Control.SelectNextControl arguments are forward or back, tab stops only,
                ' nested children included, and wrap around at the ends.
                .SelectNextControl(currentControl, isForward, True, True, True)
            End With
        End Sub

        Friend Sub SelectFirstControl()
            ' Select the first control
            With Screen
                ' Passing the screen itself as the starting control selects its first tab stop. If
                ' that is a NonMaskedTextBox, its selection is then reset.
                .SelectNextControl(Screen, True, True, True, True)
                If TypeOf .ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection
            End With
        End Sub


    End Class

#End Region

#Region "   State"

    ''' <summary>
    ''' Immutable set of flags describing the screen mode (Add or Edit) and which values are missing
    ''' or present. All of them are set once through the constructor.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property BondedPickListTypeID_HasNoClient As Boolean
        Public ReadOnly Property BondedPickListTypeID_HasNoToLocation As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoBondedPickListTypeID As Boolean
        Public ReadOnly Property HasRelatedBondedPickListID As Boolean

        Public Sub New(ByVal Add As Boolean, ByVal BondedPickListTypeID_HasNoClient As Boolean, ByVal BondedPickListTypeID_HasNoToLocation As Boolean, ByVal Edit As Boolean, ByVal HasNoBondedPickListTypeID As Boolean, ByVal HasRelatedBondedPickListID As Boolean)
            Me.Add = Add
            Me.BondedPickListTypeID_HasNoClient = BondedPickListTypeID_HasNoClient
            Me.BondedPickListTypeID_HasNoToLocation = BondedPickListTypeID_HasNoToLocation
            Me.Edit = Edit
            Me.HasNoBondedPickListTypeID = HasNoBondedPickListTypeID
            Me.HasRelatedBondedPickListID = HasRelatedBondedPickListID
        End Sub

    End Structure

#End Region

#Region "   Controller"

    Public Class Controller

        ''' <summary>
        ''' Only wires events. Configuration creates one Controller per instance, so each handler is
        ''' added once.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            Dim parentObj As Configuration = config

            With parentObj

                ' Save button Click event
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

                ' Cancel button Click event
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' BondedPickListTypeID SelectedValueChanged event
                AddHandler .Fields.BondedPickListTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BondedPickListTypeIDComboBox_SelectedValueChanged

                ' ClientID TextChanged event 
                AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
                ' ClientID button Click event  
                AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click

                ' FromLocationID SelectedValueChanged event
                AddHandler .Fields.FromLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FromLocationIDComboBox_SelectedValueChanged

                ' Notes TextChanged event
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged

                ' ToLocationID SelectedValueChanged event
                AddHandler .Fields.ToLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ToLocationIDComboBox_SelectedValueChanged

            End With

        End Sub

    End Class

#End Region

#Region "   DataBinder"

    ''' <summary>
    ''' Moves data between the data layer, SCREENDATA caches and the controls, and performs the
    ''' save.
    ''' </summary>
    Public Class DataBinder

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            ' IsDirty is cleared here, after a full RefreshControls, and after a successful save.
            Me.IsDirty = False
        End Sub

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

#Region "       Populate screen controls with data"

        Private Sub LoadScreenData()

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Setting SelectedValue and Value below would otherwise fire BusinessLogic
                ' handlers. The Finally block re-enables events even when a data-layer failure
                ' throws.
                WFSV.IsSuppressEvents = True
                Try

                ' Set control start values for constants only
                If Not (_cfg.IsInitialised) Then

                    ' Controls that are not bound to the screen data
                    .BondedPickListID = Nothing
                    .RelatedBondedPickListID = Nothing
                    .BondedPickListTypeIDComboBox.SelectedValue = CType(Nothing, Nullable(Of Integer))

                    .ClientID = Nothing
                    .FromLocationIDComboBox.SelectedValue = CType(Nothing, Nullable(Of Integer))
                    .NotesTextBox.Value = Nothing          ' If premature event thrown then Nulls the screen data values
                    .ToLocationIDComboBox.SelectedValue = CType(Nothing, Nullable(Of Integer))

                    .RelatedBondedPickListSubtitleTextTextBox.Value = Nothing
                End If

                ' Read the data, just prior to updating the screen.  Has to be after the screen initialise obviously.
                LoadScreenData()
                '  If RowVersion fails validation on load, abort
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False   '  Otherwise we leave the screen in a horrible state
                    Exit Sub
                End If

                ' Each field follows the same pattern. For an existing list (BondedPickListID
                ' set), the value comes from SCREENDATA.CacheItem. For a new list on the first
                ' fill, it comes from the spawn parameters. For a new list on later refreshes, the
                ' control keeps its current value.
                If .BondedPickListID IsNot Nothing Then
                    .RelatedBondedPickListID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.BondedPickList.Fields.RELATEDBONDEDPICKLISTID)
                End If

                If (.BondedPickListID Is Nothing) AndAlso Not _cfg.IsInitialised Then
                    .RelatedBondedPickListID = _cfg.SpawnParameters.RelatedBondedPickListID
                End If
                ' The type list is loaded on every refresh and stored in SCREENDATA. A failed
                ' result throws ScreenDataException, which Refresh turns into abort-and-close.
                SCREENDATA.BondedPickListTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.BondedPickListType.Get()
                If Not SCREENDATA.BondedPickListTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.BondedPickListTypeIDComboBox_CACHEITEM)
                .BondedPickListTypeIDComboBox.Initialize(SCREENDATA.BondedPickListTypeIDComboBox_CACHEITEM.Data, BondedPickListType.Fields.BONDEDPICKLISTTYPEID, BondedPickListType.Fields.BONDEDPICKLISTTYPENAME)
                If .BondedPickListID IsNot Nothing Then
                    .BondedPickListTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.BondedPickList.Fields.BONDEDPICKLISTTYPEID)
                End If

                If (.BondedPickListID Is Nothing) AndAlso Not _cfg.IsInitialised Then
                    .BondedPickListTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.BondedPickListTypeID
                End If
                If .BondedPickListID IsNot Nothing Then
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.BondedPickList.Fields.CLIENTID)
                End If

                If (.BondedPickListID Is Nothing) AndAlso Not _cfg.IsInitialised Then
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If
                ClientIDSelector_SetDisplayValue()
                ' The from-location list is requested with True when adding a new list and False
                ' when an existing ID is set.
                SCREENDATA.FromLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(.BondedPickListID Is Nothing)
                If Not SCREENDATA.FromLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.FromLocationIDComboBox_CACHEITEM)
                .FromLocationIDComboBox.Initialize(SCREENDATA.FromLocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
                If .BondedPickListID IsNot Nothing Then
                    .FromLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.BondedPickList.Fields.FROMLOCATIONID)
                End If

                If (.BondedPickListID Is Nothing) AndAlso Not _cfg.IsInitialised Then
                    .FromLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.FromLocationID
                End If
                ' Events are suppressed, so for a new list with a from location already chosen,
                ' the custom change handler is called directly here, and any message it returns is
                ' shown.
                If (.BondedPickListID Is Nothing) AndAlso (.FromLocationIDComboBox.SelectedValue IsNot Nothing) Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.FromLocationIDComboBox_SelectedValueChanged(.FromLocationIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
                If .BondedPickListID IsNot Nothing Then
                    .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.BondedPickList.Fields.NOTES)
                End If

                ' For a new list with a related pick list, the notes are copied from the related
                ' list on every refresh, not just the first, because IsInitialised is not checked
                ' here.
                If (.BondedPickListID Is Nothing) AndAlso (.RelatedBondedPickListID IsNot Nothing) Then
                    .NotesTextBox.Value = DirectCast(RENNONOR.DataLayer.BondedPickList.Get(.RelatedBondedPickListID), CacheItem).GetSingleValue(Of String)(DAL.Silos.BondedPickList.Fields.NOTES)
                End If

                ' The to-location choices depend on the selected type. With a type, the dependency
                ' permission is None and the list is loaded for that type. Without a type, the
                ' permission is Unregistered and the list is not loaded.
                If .BondedPickListTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ToLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.None
                    SCREENDATA.ToLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByBondedPickListType.Get(.BondedPickListTypeIDComboBox.SelectedValue)
                    If Not SCREENDATA.ToLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ToLocationIDComboBox_CACHEITEM)
                    .ToLocationIDComboBox.Initialize(SCREENDATA.ToLocationIDComboBox_CACHEITEM.Data, Location_ByBondedPickListType.Fields.LOCATIONID, Location_ByBondedPickListType.Fields.LOCATIONNAME)
                Else
                    .ToLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Unregistered
                End If

                If .BondedPickListID IsNot Nothing Then
                    .ToLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.BondedPickList.Fields.TOLOCATIONID)
                End If

                If (.BondedPickListID Is Nothing) AndAlso Not _cfg.IsInitialised Then
                    .ToLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.ToLocationID
                End If

                ' For a new list, the subtitle shown comes from the related pick list, read in the
                ' same way as the notes.
                If (.BondedPickListID Is Nothing) AndAlso (.RelatedBondedPickListID IsNot Nothing) Then
                    .RelatedBondedPickListSubtitleTextTextBox.Value = DirectCast(RENNONOR.DataLayer.BondedPickList.Get(.RelatedBondedPickListID), CacheItem).GetSingleValue(Of String)(DAL.Silos.BondedPickList.Fields.SUBTITLETEXT)
                End If

                WFSV.IsSuppressEvents = False   ' Activate events again
                ' The values just loaded count as unchanged, so IsDirty is reset after the fill.
                Me.IsDirty = False

                Finally
                    WFSV.IsSuppressEvents = False
                End Try

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Looks up the client by ID, with only the ID argument set. It shows the name from the
        ''' first returned row, or Nothing when no ID is set or no row is found. A failed lookup
        ''' throws ScreenDataException.
        ''' </summary>
        Public Sub ClientIDSelector_SetDisplayValue()

            With _cfg.Fields

                If .ClientID IsNot Nothing Then
                    Dim cItem As DAL.Framework.CacheItem = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                    If Not cItem.Success Then Throw New ScreenDataException(cItem)
                    If GeneralHelpers.IsNotEmpty(cItem.Data) Then
                        .ClientIDSelector.Value = (cItem.Data.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME)).ToString
                    Else
                        .ClientIDSelector.Value = Nothing
                    End If
                Else
                    .ClientIDSelector.Value = Nothing
                End If

            End With

        End Sub

#End Region

        ''' <summary>
        ''' Business-rule messages are gathered in the list and shown together in one message box,
        ''' one per line. The result is True only when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            Dim l As New List(Of String)

            With _cfg.Fields

            End With

            ' Display business rule failures
            If l.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, l))
            End If

            Return (l.Count = 0)

        End Function

#Region "       Save the screen"

        ''' <summary>
        ''' Passes BondedPickListID (Nothing for a new list) together with every control value to
        ''' the data-layer save, and returns whether that save succeeded.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                '-----------------------------------------------
                ' Save the data
                '-----------------------------------------------
                Dim pr As ProcResult = RENNONOR.DataLayer.BondedPickList.Save(.BondedPickListID, .BondedPickListTypeIDComboBox.SelectedValue, .ClientID, .FromLocationIDComboBox.SelectedValue, .ToLocationIDComboBox.SelectedValue, CType(.NotesTextBox.Value, String), .RelatedBondedPickListID)

                If pr.Success Then

                    ' Storing the returned value as BondedPickListID means later refreshes and
                    ' saves treat the list as an existing record.
                    .BondedPickListID = pr.ReturnValue
                    Me.IsDirty = False

                Else
                    ' Failures other than validation failures are also logged. Every failure shows
                    ' the user message.
                    If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
                    MessageBoxHelper.ShowOK(pr.UserErrorMessage())

                End If

                ' Track RowVersion validation failure, abort later.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation

                Return pr.Success

            End With

        End Function

#End Region


    End Class

#End Region

End Namespace
