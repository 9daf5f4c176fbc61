' Hosts the bonded stock broking editor screen as a subclass of the base Configuration. It builds
' its collaborators, sizes and titles the dialog, shows and refreshes it, and moves focus between
' controls. Initialise must run first: it creates Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View, and hands each one this object so they reach one another
' through its properties. ShowScreen then clears the cached selections with events suppressed,
' calls Refresh and marks the screen initialised; after that, Refresh reloads controls only when
' needed. Failures in Initialise and Refresh are recorded with SetAbortAndClose and reported to
' MainForm as a critical screen error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Forms
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Controls.Helpers
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Classes

Namespace BrokingBondedStock.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' False from the start of Initialise until the end of ShowScreen; Refresh reads it to decide
    ''' whether controls must be reloaded.
    ''' </summary>
    Public Property IsInitialised As Boolean = False

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#Region "Properties"

    ''' <summary>
    ''' Returned as Object, so the members used on it in this class, such as ActiveControl and
    ''' SelectNextControl, are late-bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm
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

    ''' <summary>
    ''' Exposes the base class field set, which Initialise creates on its first call; it is Nothing
    ''' before then, and both Controller and ApplyInitialPermissions read it.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
        Get
            Return MyBase._fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    ''' <summary>
    ''' Non screen specific custom methods
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region


    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 549
        ScreenName = "BrokingBondedStock.Editor"
        ScreenTitle = "Bonded Stock Broking"

        Try
            ' Construction order matters because Controller wires Fields events to BusinessLogic
            ' handlers, so both must exist before it. The Is Nothing guards make a repeated
            ' Initialise reuse the same objects, so event handlers are not attached twice.
            If MyBase._fields Is Nothing Then MyBase._fields = New Fields(Me)

            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)

            If _view Is Nothing Then _view = New View(Me)

            ' Runs only after all collaborators exist, so CustomMethods can reach any of them
            ' through this object.
            _customMethods.Initialise()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ApplicationExceptionTypes.UnHandledException, exception:=ex)
        Finally

            ' Runs on success too, but reports only when an abort was recorded. The
            ' ClearAbortAndClose call at the start keeps a flag from an earlier run from
            ' triggering it.
            If (IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .BatchSizeTextBox.ControlPermissions.ApplyPermissionType()
            .BatchSizeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientIDSelector.ControlPermissions.ApplyPermissionType()
            .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
            .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
            .CommissionExcVATTextBox.ControlPermissions.ApplyPermissionType()
            .CommissionExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemPriceExcVATTextBox.ControlPermissions.ApplyPermissionType()
            .ItemPriceExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
            .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
            .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .NotesTextBox.ControlPermissions.ApplyPermissionType()
            .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox.ControlPermissions.ApplyPermissionType()
            .ProductIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .RotationNoTextBox.ControlPermissions.ApplyPermissionType()
            .SalesOrderLineNoTextTextBox.ControlPermissions.ApplyPermissionType()
            .SalesOrderLineNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_EditSalesOrderLine_RotationNoButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()

        ' Suppression covers only the clearing of the cached items below; it is lifted before
        ' Refresh, so later user changes raise events normally.
        WFSV.IsSuppressEvents = True

        'Prevent the initial selection events from dirtying the screen data and making the screen unable to cancel on the first attempt
        SCREENDATA.CacheItem = Nothing


        SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing

        SCREENDATA.ProductIDComboBox_CACHEITEM = Nothing

        WFSV.IsSuppressEvents = False



        ' IsInitialised is still False here, so this Refresh always reloads the controls.
        Refresh()

        ' Standard Windows Forms wiring: Enter presses the save button and Escape presses the
        ' cancel button.
        DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        DirectCast(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl

        DataBinder.SetControlInitialValues()

        ' Set last, so from now on Refresh skips the reload while the binder is clean and
        ' SCREENDATA.IsValid() is true.
        IsInitialised = True
    End Sub


    Public Overrides Sub Refresh()

        Try
            ' Reloads unless the screen is initialised, not dirty and valid. For example, after
            ' ShowScreen with no edits, IsInitialised True and IsDirty False make the first part
            ' False, so a True IsValid() skips the reload. Once an edit makes IsDirty True, the
            ' reload runs.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then

                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            ' Permissions, state and initial focus are refreshed on every call, whether or not the
            ' controls were reloaded above.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Display)
            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ApplicationExceptionTypes.UnHandledException, exception:=ex)
        Finally
            If (IsAbortAndClose) Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        ' View is created in Initialise, so this must not be called before it.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()


        ' Falls back to the first tab-stop control when no initial control is set.
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If

    End Sub


    ''' <summary>
    ''' Move to the next control, starting at the current control.
    '''     Wrap is specified by default, because Control.SelectNextControl does not do this consistently.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Select the first control on the screen.
    ''' Note: This fails to work as expected if the container (screen) visible state is false,
    '''         or if the screen does not have any selectable controls with wrap = true.
    ''' </summary>
    Friend Sub SelectFirstControl()
        ' Passing the screen itself as the start control makes the search begin from the
        ' container, so the first tab-stop control inside it is chosen.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        'If we are selecting a TEXTBOX ctl, then ResetSelection() on it, to force a focus action
        If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
            DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End If
    End Sub


End Class
End Namespace
