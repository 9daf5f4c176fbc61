' Runs the invoice summary processing dialog. Initialise sets the dialog size and titles, then
' creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View components,
' each sharing this Configuration. Controller then attaches field events to BusinessLogic
' handlers. ShowScreen clears the SCREENDATA caches, calls Refresh while IsInitialised is still
' False, then wires the accept and cancel buttons and marks the screen initialised. Refresh asks
' DataBinder to load the summary chosen by the spawn parameters, then updates permissions,
' subtitle and focus. Errors in Initialise and Refresh become abort-and-close requests, which are
' reported through MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports System.Windows.Forms
Imports CloudStreet.reporting
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Validation
Imports QUAVIRA.Common.GlobalEnums

Namespace ClientInvoiceSummary_Process.Editor

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods
		''' <summary>
		''' False until ShowScreen's first Refresh completes; while False, RefreshControls wipes and
		''' reseeds the fields and Refresh runs PostInitialise.
		''' </summary>
		Property IsInitialised As Boolean = False
		Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As ICustomMethodResult
		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False


		Friend ReadOnly Property Screen() As Object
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

		''' <summary>
		''' Shadows the base member so callers get this screen's Fields type with its named
		''' controls, backed by _fields.
		''' </summary>
		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' True only when the focused control's Name is exactly "CancelButton".
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

		'===============================================================================================================
		'= Initialisation
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			' Reset so that the Refresh triggered by ShowScreen treats this as a first load.
			IsInitialised = False

			'Dialog Settings
			ClearAbortAndClose()
			DialogWidth = 620
			DialogHeight = 429
			ScreenName = "ClientInvoiceSummary_Process.Editor"
			ScreenTitle = "Invoice Summary Processing"

			Try
				' Components 
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				' Custom Methods
				_customMethods.Initialise()

			Catch ex As QUAVIRA.Common.Structures.ScreenDataException
				' A ScreenDataException carries its own error type, parameter text and user
				' message. Any other exception is recorded as a critical error.
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ErrorType.CriticalError, , ex)
			Finally
				' In Finally so both Catch paths are reported. ClearAbortAndClose ran at the
				' start, so this only fires if something during this call requested an abort.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try

		End Sub

		'===============================================================================================================
		'= Permissions
		Public Overrides Sub ApplyInitialPermissions()
			' Each field and its label has its permission type applied separately.
			' MainCancelButton is not in this list.
			With Me.Fields
				.InvoiceContactEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
				.InvoiceContactEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
				.IsMarkAsSentCheckBox.ControlPermissions.ApplyPermissionType()
				.IsMarkAsSentCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.ApplyPermissionType()
				.IsPrintEmailIndividualInvoicesCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsPrintEmailInvoiceSummaryCheckBox.ControlPermissions.ApplyPermissionType()
				.IsPrintEmailInvoiceSummaryCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.ProcessingTextBox.ControlPermissions.ApplyPermissionType()
				.ProcessingTextBox_Label.ControlPermissions.ApplyPermissionType()
				.CommTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.CommTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub


		'===============================================================================================================
		'= Show the screen
		Public Overrides Sub ShowScreen()

			' Turn control events off
			WFSV.IsSuppressEvents = True

			' Clear any cached screen and dropdown data
			SCREENDATA.CacheItem = Nothing
			' With both caches cleared, the following Refresh cannot reuse data from an earlier
			' showing, and LoadScreenData fetches it again.
			SCREENDATA.CommTypeIDComboBox_CACHEITEM = Nothing

			' All good, turn control events back on again
			WFSV.IsSuppressEvents = False

			' Show / refresh the screen (Form)
			Me.Refresh()


			' Buttons
			DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			' Sets the standard WinForms form buttons, so Enter clicks MainSaveButton and Escape
			' clicks MainCancelButton.
			DirectCast(Me.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl
			' The ampersand makes Alt+O the keyboard mnemonic for the renamed save button.
			Me.Fields.MainSaveButton.Caption = "C&onfirm"

			' Initialise the main screen contents
			Me.DataBinder.SetControlInitialValues()
			' Set only after Refresh, so that first Refresh still saw IsInitialised False and
			' performed the full reset and PostInitialise.
			Me.IsInitialised = True

		End Sub


		'===============================================================================================================
		'= Refresh
		Public Overrides Sub Refresh()

			Try
				' 1) Refreshing the control values from the underlying business objects
				'    Go and get all our data - but only if we have not got it already or the data is no longer valid
				If (Not (IsInitialised AndAlso Not _dataBinder.IsDirty)) OrElse Not SCREENDATA.IsValid() Then
					_dataBinder.RefreshControls()
				End If

				' 2) Any custom methods that need to be run 
				Me.IsContentShowing = True

				If Not IsInitialised Then
					' PostInitialise runs only on the first Refresh. A result that carries a
					' message is thrown so that the Catch below turns it into an abort.
					Me.CustomMethodResult = _customMethods.PostInitialise()
					If Me.CustomMethodResult.HasMessage Then Throw New ScreenDataException(Me.CustomMethodResult)
				End If

				' 3) Refreshing the control permissions (which control is enabled and which is not)
				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refreshing, Nothing)

				' 4) Set the Selected (Sub) Title
				Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle

				' 5) Various screen specific updates to the screen (show/hide fields etc.)
				_businessLogic.RefreshState()

				' 6) Set the focus into the first control in the list
				SelectInitialControl()

				' 7) Refresh the menu items if required
				If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch ex As ScreenDataException
				' Same handling as in Initialise: abort-and-close is requested, and the Finally
				' reports it to MainForm.
				SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ErrorType.CriticalError, , ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try

		End Sub


		'===============================================================================================================
		'= Get the view
		Public Overrides Function GetScreenView() As LayoutPanel
			' Delegates building the layout to the View created in Initialise.
			Return _view.CreateScreen
		End Function


		'===============================================================================================================
		'= Form Events
		Public Overrides Sub KeyDown(key As KeyEventArgs)
			' Pass the keydown through to business logic for processing
			_businessLogic.KeyDown(key)
		End Sub


		'===============================================================================================================
		'= INITIAL CONTROL
		Public Overrides Sub SelectInitialControl()
			' An explicitly set InitialControl gets focus and selection. Otherwise the first tab
			' stop on the form is chosen.
			If Me.InitialControl IsNot Nothing Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else : Me.SelectFirstControl()
			End If
		End Sub


		'===============================================================================================================
		'= SELECT THE NEXT / PREVIOUS CONTROL
		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

			' Select the next control on the form, searching nested controls as well
			Screen.SelectNextControl(currentControl, isForward, True, True, True)

		End Sub

		''' <summary>
		''' Passing the form itself as the starting control, moving forward with tab-stop-only,
		''' nested and wrap all True, selects the form's first tab-stop control.
		''' </summary>
		Friend Sub SelectFirstControl()

			' If no initial control is specified then we just select the next control from the form
			Screen.SelectNextControl(Screen, True, True, True, True)
			' A NonMaskedTextBox that receives focus this way has its text selection reset.
			If TypeOf (Screen.ActiveControl) Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
		End Sub

	End Class

	''' <summary>
	''' Immutable set of four screen-state flags; each one is fixed once by the constructor.
	''' </summary>
	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasSentDateTime As Boolean
		Public ReadOnly Property IsNotPrintEmailInvoiceSummary As Boolean

		Public Sub New(ByVal Add As Boolean,
					   ByVal Edit As Boolean,
					   ByVal HasSentDateTime As Boolean,
					   ByVal IsNotPrintEmailInvoiceSummary As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.HasSentDateTime = HasSentDateTime
			Me.IsNotPrintEmailInvoiceSummary = IsNotPrintEmailInvoiceSummary
		End Sub

	End Structure

	''' <summary>
	''' Connects the save and cancel clicks, the three checkbox toggles and the comm type selection
	''' to the matching BusinessLogic methods. It keeps no state of its own.
	''' </summary>
	Public Class Controller

		Sub New(config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.IsMarkAsSentCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMarkAsSentCheckBox_ToggleStateChanged
				AddHandler .Fields.IsPrintEmailIndividualInvoicesCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPrintEmailIndividualInvoicesCheckBox_ToggleStateChanged
				AddHandler .Fields.IsPrintEmailInvoiceSummaryCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPrintEmailInvoiceSummaryCheckBox_ToggleStateChanged
				AddHandler .Fields.CommTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CommTypeIDComboBox_SelectedValueChanged
			End With
		End Sub

	End Class

	''' <summary>
	''' Moves data between the data layer, the SCREENDATA cache and the Fields controls. IsDirty
	''' controls whether Refresh reloads.
	''' </summary>
	Public Class DataBinder

		Private ReadOnly _cfg As Configuration
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' Fetches the summary by Fields.ClientInvoiceSummaryID. It throws if the fetch fails or
		''' the result is not exactly one row, and clears the cache when there is no ID.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .ClientInvoiceSummaryID IsNot Nothing Then
					Dim summaryCacheItem As CacheItem = RENNONOR.DataLayer.ClientInvoiceSummary _
							.Get(Nothing,
								 Nothing,
								 Nothing,
								 .ClientInvoiceSummaryID,
								 False,
								 False,
								 False)
					' Check for errors
					If summaryCacheItem.Success = False Then Throw New ScreenDataException(summaryCacheItem)
					If summaryCacheItem.IsSingleRow = False Then Throw New ScreenDataException(summaryCacheItem, True, False)
					SCREENDATA.CacheItem = summaryCacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub


		Public Sub RefreshControls()
			With _cfg.Fields
				' Events are suppressed while values are loaded. The Finally turns them back on
				' even if a load throws or the method exits early.
				WFSV.IsSuppressEvents = True
				Try

				' First load only: every field and control is cleared, then the ID is taken from
				' the spawn parameters. Later refreshes keep the ID and the user's choices.
				If Not _cfg.IsInitialised Then
					.ClientInvoiceSummaryID = Nothing
					.ClientName = Nothing
					.InvoiceContactName = Nothing
					.SentDateTime = Nothing

					.InvoiceContactEmailAddressTextBox.Value = Nothing
					.IsMarkAsSentCheckBox.IsChecked = False
					.IsPrintEmailIndividualInvoicesCheckBox.IsChecked = False
					.IsPrintEmailInvoiceSummaryCheckBox.IsChecked = False
					.ProcessingTextBox.Value = Nothing
					.CommTypeIDComboBox.SelectedValue = Nothing

					.ClientInvoiceSummaryID = _cfg.SpawnParameters.ClientInvoiceSummaryID
				End If

				LoadScreenData()


				' LoadScreenData throws rather than setting this flag, so this covers an abort
				' already requested elsewhere. Exit Sub still runs the Finally.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' These reads rely on LoadScreenData having cached the single row for this ID. The
				' True argument is passed unchanged to GetSingleValue.
				If .ClientInvoiceSummaryID IsNot Nothing Then .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.CLIENTNAME, True)
				If .ClientInvoiceSummaryID IsNot Nothing Then .InvoiceContactName = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.INVOICECONTACTNAME, True)
				If .ClientInvoiceSummaryID IsNot Nothing Then .SentDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.SENTDATETIME, True)
				If .ClientInvoiceSummaryID IsNot Nothing Then .InvoiceContactEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.INVOICECONTACTEMAILADDRESS, True)
				' On the first load all three checkboxes end unticked whether or not an ID exists.
				' On later refreshes the user's ticks are kept.
				If .ClientInvoiceSummaryID IsNot Nothing Then If Not _cfg.IsInitialised Then .IsMarkAsSentCheckBox.IsChecked = False
				If .ClientInvoiceSummaryID Is Nothing Then If Not _cfg.IsInitialised Then .IsMarkAsSentCheckBox.IsChecked = False
				If .ClientInvoiceSummaryID IsNot Nothing Then If Not _cfg.IsInitialised Then .IsPrintEmailIndividualInvoicesCheckBox.IsChecked = False
				If .ClientInvoiceSummaryID Is Nothing Then If Not _cfg.IsInitialised Then .IsPrintEmailIndividualInvoicesCheckBox.IsChecked = False
				If .ClientInvoiceSummaryID IsNot Nothing Then If Not _cfg.IsInitialised Then .IsPrintEmailInvoiceSummaryCheckBox.IsChecked = False
				If .ClientInvoiceSummaryID Is Nothing Then If Not _cfg.IsInitialised Then .IsPrintEmailInvoiceSummaryCheckBox.IsChecked = False

				' With a summary, the comm type combo is enabled and filled with that summary's
				' comm types, using ID as value and name as text. Without one it is hidden.
				If .ClientInvoiceSummaryID IsNot Nothing Then
					.CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					SCREENDATA.CommTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.Get(.ClientInvoiceSummaryID)
					If SCREENDATA.CommTypeIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.CommTypeIDComboBox_CACHEITEM)
					.CommTypeIDComboBox.Initialize(SCREENDATA.CommTypeIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.CommType_ByClientInvoiceSummary.Fields.COMMTYPEID, QUAVIRA.Common.DAL.Silos.CommType_ByClientInvoiceSummary.Fields.COMMTYPENAME)
				Else : .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
				End If

				WFSV.IsSuppressEvents = False
				' Cleared so the next Refresh skips reloading unless something marks the binder
				' dirty again.
				IsDirty = False
				Finally
					WFSV.IsSuppressEvents = False
				End Try
			End With
		End Sub


		Public Sub SetControlInitialValues()
		End Sub


		''' <summary>
		''' The client name becomes the header subtitle. It is Nothing when no summary ID was
		''' supplied.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.ClientName
		End Function


		''' <summary>
		''' Any collected messages are shown together in one OK box, one per line. The result is
		''' True only when no messages were collected.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				' Setup the structure of all messages
				Dim message As New List(Of String)

				' Set the message and allow the save/discard/cancel dialog to be shown
				If message.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, message), False)
				Return (message.Count = 0)
			End With
		End Function

	End Class

End Namespace
