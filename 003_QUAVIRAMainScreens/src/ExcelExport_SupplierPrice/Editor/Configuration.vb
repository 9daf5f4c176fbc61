' Manages one dialog screen for exporting supplier prices. Initialise creates the screen's helper
' objects once, each given this Configuration, with Controller built after Fields and
' BusinessLogic because its constructor wires their buttons and handlers together. ShowScreen
' clears the filters, calls Refresh, then sets dialog buttons and captions, and only then marks
' the screen initialised. Refresh reads IsInitialised and MainTab_IsInitialised, so its first run
' after Initialise resets controls, runs post-initialise logic and seeds filters from spawn
' parameters; later runs skip most of that. Failures go through SetAbortAndClose, and a Finally
' block then reports the critical error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.ExcelExport_SupplierPrice

Namespace ExcelExport_SupplierPrice.Editor

Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  ''' <summary>
  ''' False from Initialise until the end of ShowScreen; Refresh and DataBinder read it to do
  ''' first-time work.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
  ''' <summary>
  ''' Once True, DataBinder stops copying spawn parameters into the main-tab filters.
  ''' </summary>
  Public Property MainTab_IsInitialised As Boolean = False

  ''' <summary>
  ''' Hides the base property with the concrete type; Initialise fills it by cast.
  ''' </summary>
  Public Overloads Property SpawnParameters As SpawnParameters

  Friend Property CustomMethodResult As ICustomMethodResult

  ''' <summary>
  ''' Whether to close the screen on saving via clicking the Save button. Defaults to True.
  ''' </summary>
  Friend Property IsCloseOnSave As Boolean = True

  ''' <summary>
  ''' Whether to reset the screen on saving via clicking the Save button. Defaults to False.
  ''' </summary>
  Friend Property IsResetOnSave As Boolean = False

#Region " Properties "

  ''' <summary>
  ''' Typed Object, so ActiveControl and SelectNextControl calls on it are late-bound.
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
      ' The cast relies on Initialise having stored a Fields instance in the base field.
      Return DirectCast(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' Matches the Name given to MainCancelButton in Fields; renaming either breaks this check.
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region

#Region " Initialise "

  Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

    ' Runs before the Try, so a wrong parameter type throws here instead of aborting the screen.
    Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
    Me.IsInitialised = False
    Me.MainTab_IsInitialised = False

    ' Clears any earlier abort so the Finally block reacts only to failures in this call.
    Me.ClearAbortAndClose()

    Me.DialogWidth = 320
    Me.DialogHeight = 226

    Me.ScreenName = "ExcelExport_SupplierPrice.Editor"
    Me.ScreenTitle = "Export Supplier Prices"

    Try
      ' Created only when missing, so a repeat Initialise reuses objects and Controller does not
      ' attach its handlers twice.
      If Me._fields Is Nothing Then
        Me._fields = New Fields(Me)
      End If

      If Me._customMethods Is Nothing Then
        Me._customMethods = New CustomMethods(Me)
      End If

      If Me._dataBinder Is Nothing Then
        Me._dataBinder = New DataBinder(Me)
      End If

      If Me._businessLogic Is Nothing Then
        Me._businessLogic = New BusinessLogic(Me)
      End If

      If Me._controller Is Nothing Then
        Me._controller = New Controller(Me)
      End If

      If Me._view Is Nothing Then
        Me._view = New View(Me)
      End If

      Me._customMethods.Initialise()

    Catch sdex As ScreenDataException

      Me.SetAbortAndClose(sdex.ErrorType, sdex.Message, Nothing, sdex.ParameterText, sdex.UserErrorMessage, Nothing)

    Catch ex As Exception

      ' Any other exception aborts with error type 19 and carries the exception itself.
      Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

    Finally

      If Me.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me, Nothing)
      End If

    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()

    With Me.Fields
      .ExportProgressTextBox.ControlPermissions.ApplyPermissionType()
      .ExportProgressTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With

  End Sub

#End Region

#Region " Show Screen "

  Public Overrides Sub ShowScreen()
    ' Events stay suppressed while the filters are cleared, so no change handlers fire.
    WFSV.IsSuppressEvents = True

    Me.Fields.Main_SupplierIDFilter = Nothing

    Me.Fields.Main_SupplierQuoteIDFilter = Nothing

    Me.Fields.Main_ProductTypeIDFilter = Nothing

    Me.Fields.Main_ProductIDFilter = Nothing

    Me.Fields.Main_StockTypeIDFilter = Nothing

    Me.Fields.Main_ProducerIDFilter = Nothing



    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so this Refresh does the first-time work.
    Me.Refresh()

    ' Enter triggers Save and Escape triggers Close.
    DirectCast(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    DirectCast(Me.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl


    ' Replaces the captions set in the Fields constructor.
    Me.Fields.MainSaveButton.Caption = "Save As"


    Me.Fields.MainCancelButton.Caption = "Close"

    Me.DataBinder.SetControlInitialValues()


    ' Set last, so later Refresh calls rerun RefreshControls only when the DataBinder is dirty.
    Me.IsInitialised = True

  End Sub

#Region " Refresh "

  Public Overrides Sub Refresh()
    Try
      If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty Then
        Me._dataBinder.RefreshControls()
      End If


      '		Populate content
      Me.IsContentShowing = True

      If Not Me.IsInitialised Then
        Me._businessLogic.PostInitialise_Action()
      End If

      '   Refresh tab filters
      Me.IsScreenTabFilterRefreshInProgress = True

      ' IsValid always returns True, so filters are reseeded only on the first refresh after
      ' Initialise.
      If Not Me.MainTab_IsInitialised OrElse Not TAB_MAIN_FILTER_DATA.IsValid(Me.Fields) Then
        Me._dataBinder.RefreshTabFilters_MainTab()
      End If

      Me.IsScreenTabFilterRefreshInProgress = False

      '   Refresh control permissions when activating a tab          
      '   (Done before refreshing the loaded tabs in case permissions are changed on tab activation)
      Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.TabActivation, Nothing)

      ' Set after the filter refresh, so spawn parameters reach the filters during that first pass
      ' only.
      Me.MainTab_IsInitialised = True

      Me.SelectInitialControl()
      '   Rebuild the recent menu items
      If RENNONOR.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

    Catch sdex As ScreenDataException

      Me.SetAbortAndClose(sdex.ErrorType, sdex.Message, Nothing, sdex.ParameterText, sdex.UserErrorMessage, Nothing)

    Catch ex As Exception

      Me.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

    Finally

      If Me.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me, Nothing)
      End If

    End Try

  End Sub

#End Region

#End Region

#Region " Create Screen "

  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

#End Region

#Region " KeyDown "

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    Me._businessLogic.KeyDown(key)
  End Sub

#End Region

#Region " Select Initial Control "

  Public Overrides Sub SelectInitialControl()

    ' Uses the InitialControl if one is set; otherwise focus goes to the first tab stop.
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()

    Else
      Me.SelectFirstControl()

    End If

  End Sub

#End Region

#Region " Select Next Control "

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' With wrap on, tabbing past the last control returns to the first.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

#End Region

#Region " Select First Control "

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab stop; a NonMaskedTextBox there then has
    ' its selection reset.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then
      DirectCast(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

End Class

End Namespace
