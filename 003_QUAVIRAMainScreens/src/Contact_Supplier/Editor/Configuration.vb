' Hosts the supplier contact editor dialog. It sizes and titles the screen and creates the Fields,
' DataBinder, BusinessLogic, Controller and View helpers, each handed this configuration so they
' share one Fields instance and one IsInitialised flag. Initialise must run before ShowScreen.
' ShowScreen clears cached data, calls Refresh to load the controls, wires the default buttons and
' only then marks the screen initialised. Refresh reloads data through the DataBinder, asks
' BusinessLogic to recompute permissions and state, and restores focus. An exception during setup
' or refresh becomes an abort-and-close request that MainForm reports as a critical screen error.
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace Contact_Supplier.Editor

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Property IsInitialised As Boolean = False
		Public Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False


		''' <summary>
		''' Typed as Object, so members such as ActiveControl and SelectNextControl on DialogForm
		''' are resolved by late binding at run time.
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
		''' Casts the base class's _fields to this screen's Fields type; it is Nothing until
		''' Initialise creates it.
		''' </summary>
		Friend ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property


		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property


    Public Overrides Sub Initialise(parameters As ISpawnParameters)

      SpawnParameters = CType(parameters, SpawnParameters)

      ' Cleared first so that the first Refresh reached through ShowScreen reloads every control
      ' from scratch.
      _IsInitialised = False
      ClearAbortAndClose
      DialogWidth = 540
      DialogHeight = 626
      ScreenName = "Contact_Supplier.Editor"
      ScreenTitle = "Contact (Supplier)"

      ' Helpers are created only when missing, so a repeated Initialise reuses the instances
      ' already built.
      Try
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If
        If _dataBinder Is Nothing Then
          _dataBinder = New DataBinder(Me)
        End If
        If _businessLogic Is Nothing Then
          _businessLogic = New BusinessLogic(Me)
        End If
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If
      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ProcResultErrorType.Exception,,ex)
      Finally
        ' Runs after either catch, so a failure in any constructor closes the screen through
        ' MainForm.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub


    ''' <summary>
    ''' Applies the stored permission type to each editable control, its label, and the Save and
    ''' Delete buttons; the Cancel button is not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
        .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FirstNameTextBox.ControlPermissions.ApplyPermissionType()
        .FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .HomePhoneTextBox.ControlPermissions.ApplyPermissionType()
        .HomePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsKeyContactCheckBox.ControlPermissions.ApplyPermissionType()
        .IsKeyContactCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsPOContactCheckBox.ControlPermissions.ApplyPermissionType()
        .IsPOContactCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .LastNameTextBox.ControlPermissions.ApplyPermissionType()
        .LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MobilePhoneTextBox.ControlPermissions.ApplyPermissionType()
        .MobilePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
        .OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PositionTextBox.ControlPermissions.ApplyPermissionType()
        .PositionTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TitleIDComboBox.ControlPermissions.ApplyPermissionType()
        .TitleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub


		Public Overrides Sub ShowScreen()

			' Events are suppressed while the cached contact row and title list are dropped, so no
			' change handlers fire on the cleared data.
			IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.TitleIDComboBox_CACHEITEM = Nothing
      IsSuppressEvents = False

			' Because _IsInitialised is still False here, this Refresh always reloads the controls
			' from the spawn parameters and the database.
			Refresh()

			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

			_dataBinder.SetControlInitialValues()
			' Set last; from now on Refresh skips reloading while the binder is clean and
			' SCREENDATA stays valid.
			_IsInitialised = True

		End Sub


    Public Overrides Sub Refresh()

      Try
				' Reloads unless all three hold: initialised, not dirty, and SCREENDATA valid. For
				' example, during ShowScreen _IsInitialised is False, so the controls are
				' reloaded.
				If Not (_IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

				IsContentShowing = True

        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.FormRefresh)
        _businessLogic.RefreshState

				SelectInitialControl

				' The main menu is refreshed only when RENNONOR asks for menu count updates.
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ProcResultErrorType.Exception,,ex)
      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub


		Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

			Return _view.CreateScreen()

		End Function


		Public Overrides Sub KeyDown(key As KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub


    ''' <summary>
    ''' Calls Focus and then Select on the configured InitialControl; with none set, the first tab
    ''' stop on the form is chosen instead.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub


		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub


		Friend Sub SelectFirstControl()

			' Passing the form itself as the start control, with wrap on, selects the first
			' tab-stop control inside it; if that is a plain text box, its selection is then
			' reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection

		End Sub

	End Class

End Namespace
