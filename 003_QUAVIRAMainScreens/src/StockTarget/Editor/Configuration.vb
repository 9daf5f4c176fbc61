' Runs the "Depot Stock Target" dialog screen by creating and coordinating its collaborators:
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, each built with this
' configuration. Initialise stores the spawn parameters and creates the collaborators, and any
' failure sets the abort flag and reports it to the main form. ShowScreen clears the cached list
' data and calls Refresh, then sets IsInitialised to True. Because of that order, the first
' Refresh runs with IsInitialised False, which makes DataBinder.RefreshControls reset every field
' and apply the spawn parameters. The Friend properties at the end let the collaborators reach
' each other through this shared instance.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos

Namespace StockTarget.Editor

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Screen construction methods "

        ''' <summary>
        ''' New instances close the dialog after a successful save and do not reset it, until
        ''' something changes IsCloseOnSave or IsResetOnSave.
        ''' </summary>
        Public Sub New()
            IsInitialised = False
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean

        ''' <summary>
        ''' Screen size, names and collaborators are set here, so this must run before ShowScreen,
        ''' GetScreenView or Refresh touch _view, _dataBinder or _businessLogic.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            'This method is required to pass in spawn parameters.
            'Uses these to lazy load appropriately.

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)


            IsInitialised = False
            ' The abort state is cleared first so that a failure left over from an earlier call
            ' cannot trigger the critical-error report in the Finally block.
            ClearAbortAndClose()
            DialogWidth = 620
            DialogHeight = 458

            ScreenName = "StockTarget.Editor"
            ScreenTitle = "Depot Stock Target"

            Try
                ' Each collaborator is created only if it does not exist yet, so a repeated
                ' Initialise reuses the same instances and their state.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own error type, message, parameter text and
                ' user message on to the abort. Any other exception is recorded as Unhandled
                ' together with the exception object.
                SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Unhandled, , ex)
            Finally
                ' Finally runs after either catch and also on success, but the main form is told
                ' only when one of the catches actually set the abort flag.
                If IsAbortAndClose Then DirectCast(My.Forms.MainForm, MainForm).ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies the permission type to every data control, to its label, and to the save and
        ''' delete buttons. The cancel button is not in this list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .DaysSinceLastSaleTextBox.ControlPermissions.ApplyPermissionType()
                .DaysSinceLastSaleTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Last90DaySalesQtyTextBox.ControlPermissions.ApplyPermissionType()
                .Last90DaySalesQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MaxQtyTextBox.ControlPermissions.ApplyPermissionType()
                .MaxQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MinQtyTextBox.ControlPermissions.ApplyPermissionType()
                .MinQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .SalesDaysTextBox.ControlPermissions.ApplyPermissionType()
                .SalesDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockQtyTextBox.ControlPermissions.ApplyPermissionType()
                .StockQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DefaultStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .DefaultStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' The suppression flag is raised while the four cache items are set to Nothing and
            ' lowered before Refresh, so Refresh and RefreshControls start with empty caches and
            ' fetch fresh data.
            WFSV.IsSuppressEvents = True
            'Prefetch or reset any dropdown cache data to ensure latest on refresh...
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DefaultStockLocationIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            Refresh()

            'Use the save / cancel buttons as the form's accept / cancel buttons
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()

            ' This is set only after the first Refresh. Later Refresh calls skip the reload when
            ' the data is clean and valid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                'Reload control values unless already initialised, not dirty and the screen data is valid
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True

                'Must be done first in order to assert user permissions for data population and references
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.SystemUpdate)

                'Env agnostic: this can be called from a variety of member entry points, and instead the state
                'machine should inspect the screen's property states to self assert the screen state, restore focus.
                _businessLogic.RefreshState()

                'leave with initial control given focus
                SelectInitialControl()

                'Menu counts are fetched only when required 
                If RENNONOR.IsRefreshMenuCount Then CType(My.Forms.MainForm, MainForm).RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Unhandled, , ex)
            Finally
                If IsAbortAndClose Then DirectCast(My.Forms.MainForm, MainForm).ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Function GetScreenView() As LayoutPanel

            Return _view.CreateScreen()

        End Function
        Public Overrides Sub KeyDown(key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub
        Public Overrides Sub SelectInitialControl()

            ' Both Focus and Select are called on the configured control. Without one, focus falls
            ' back to the first tab-stop control on the dialog.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' With wrap True, moving forward past the last tab stop returns to the first, and
            ' moving backward from the first goes to the last. Nested containers are searched too.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()

            ' Starting the search from the form itself lands on its first tab-stop control. A
            ' NonMaskedTextBox found there then has its text selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' The dialog form is returned typed as Object, so calls such as SelectNextControl and
        ''' ActiveControl on it are bound at run time, not at compile time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm
            End Get
        End Property

#Region " Shared Properties "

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

        ''' <summary>
        ''' Shadows the base Fields member and casts the inherited _fields to this screen's Fields
        ''' type, which exposes the StockTarget controls.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the active control's Name is exactly "CancelButton". The
                ' comparison is by name, not by control reference.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region

    End Class

End Namespace
