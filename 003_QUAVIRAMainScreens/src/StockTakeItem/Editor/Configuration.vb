' Sets up the stocktake item editor dialog: it fixes the dialog's size and title and owns one
' instance each of the fields, custom methods, data binder, business logic, controller and view,
' all built with a reference back to this object. Initialise creates these parts only when absent,
' then ShowScreen clears cached screen data, refreshes, wires Enter and Escape to save and cancel,
' and sets initial values before marking the screen initialised. Refresh reloads controls when
' needed, runs PostInitialise on the first pass, and recomputes permissions and state. Key presses
' and focus movement are forwarded to BusinessLogic and the dialog form.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.StockTakeItem.Editor

Namespace StockTakeItem.Editor

  '-------------------------------------------------------------------------------------------------------------------------
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' By default a successful save closes the dialog rather than resetting it.
    ''' </summary>
    Public Sub New()
      IsInitialised = False
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

#Region "Variables"
    ''' <summary>
    ''' Each component is created once by Initialise and reused on later Initialise calls.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

#Region "Public-Facing Interface"


    ''' <summary>
    ''' Stores the spawn parameters and clears any earlier abort state before building the parts.
    ''' Fields is created first, before the components that reach the fields through this
    ''' configuration.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal parameters As ISpawnParameters)
      '-------------------------------------------------------------------------------------------------------------------------
      Me.SpawnParameters = parameters


      IsInitialised = False
      ' Without this, an abort left over from an earlier run would raise ScreenCriticalError in
      ' this run's Finally block.
      ClearAbortAndClose()

      '----------------------------------------------------------------------------------------------------------
      ' Main Screen Level Configuration
      '----------------------------------------------------------------------------------------------------------
      Me.DialogWidth = 520
      Me.DialogHeight = 284
      Me.ScreenName = "StockTakeItem.Editor"
      Me.ScreenTitle = "Add Unlisted Stocktake Item"

      Try

        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        '----------------------------------------------------------------------------------------------------------
        ' Initialise None-View instances
        '----------------------------------------------------------------------------------------------------------
        _customMethods.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

#End Region


    ''' <summary>
    ''' Pushes each control's configured permission type onto the control itself.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ActualItemQtyTextBox.ControlPermissions.ApplyPermissionType()
        .ActualItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
        .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
        .StockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' IsInitialised stays False until the end of this method, so the Refresh call takes the
    ''' first-pass path: it reloads the controls and runs PostInitialise. Later Refresh calls skip
    ''' PostInitialise.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing
      SCREENDATA.StockLocationIDComboBox_CACHEITEM = Nothing

      WFSV.IsSuppressEvents = False
      Refresh()
      ' The standard Form AcceptButton and CancelButton properties make Enter click Save and
      ' Escape click Cancel.
      Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      Me.DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
      DataBinder.SetControlInitialValues()

      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      '-------------------------------------------------------------------------------------------------------------------------
      Try
        ' Controls are reloaded when the screen is not yet initialised, when there are unsaved
        ' edits, or when the screen data check fails.
        If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
          _dataBinder.RefreshControls()
        End If

        Me.IsContentShowing = True
        If Not IsInitialised Then
          CustomMethodResult = _customMethods.PostInitialise()
          ' A result that carries a message is turned into a ScreenDataException, so it follows
          ' the abort-and-close path.
          If CustomMethodResult.HasMessage Then Throw New ScreenDataException(CustomMethodResult)
        End If

        ' Permissions must be computed before RefreshState, because RefreshState reapplies the
        ' save button's permission.
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh)
        _businessLogic.RefreshState()
        SelectInitialControl()
        ' The menu items are refreshed only when this global flag is set.
        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ErrorType.ScreenConfiguration, Nothing, ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

#End Region

#Region "Properties"

    Public Property IsInitialised() As Boolean
      Get
        Return _IsInitialised
      End Get
      Set(value As Boolean)
        _IsInitialised = value
      End Set
    End Property
    Private _IsInitialised As Boolean

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property
    Private _SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult() As ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property
    Private _CustomMethodResult As ICustomMethodResult

    Friend Property IsCloseOnSave() As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property
    Private _IsCloseOnSave As Boolean

    Friend Property IsResetOnSave() As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property
    Private _IsResetOnSave As Boolean

    ''' <summary>
    ''' Returns DialogForm typed as Object, so ActiveControl and SelectNextControl calls on it are
    ''' late-bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return DialogForm
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    ''' <summary>
    ''' Hides the base Fields with a typed view of the same object. DirectCast throws
    ''' InvalidCastException if the stored object is a different type.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields() As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region "Methods"

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Focuses InitialControl when one is set; otherwise the first tab-stop control gets focus.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      '-------------------------------------------------------------------------------------------------------------------------

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' With wrap enabled, F8 on the last control moves focus back to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Searching forward from the form itself finds the first tab-stop control. If that control
      ' is a NonMaskedTextBox, its text selection is then reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

  End Class

End Namespace
