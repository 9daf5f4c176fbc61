Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls

Namespace BondedPickListItem.Editor
    ''' <summary>
    ''' Event handlers and permission rules for one pick-list line editor. All screen state is
    ''' reached through the Configuration passed in; this class holds only the last computed State.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return Me._currentState
            End Get
        End Property

        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

        ''' <summary>
        ''' Enter and Esc never reach this method's logic. F7/F8 move focus, and F11/F12 only
        ''' highlight a button. Alt+S and Alt+C act only when the button's current permission is
        ''' Full, so a shortcut can't do what a disabled button can't.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Note that key combinations involving <Enter> and <Esc> are handled natively in ScreenBase.vb

            Try
                With Me._cfg
                    ' Control function keys
                    If e.KeyCode = Windows.Forms.Keys.F7 Then
                        .SelectNextControl(.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
                        .SelectNextControl(.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
                        .Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Full Then
                            .Fields.MainSaveButton.Select()
                            ' The sender and args are Nothing, so MainSaveButton_Click must not
                            ' depend on them. It rechecks the Save permission itself, so this path
                            ' and a mouse click follow the same guard.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                        .Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Full Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch e2 As ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                ' Any exception that is not a ScreenDataException is reported with a fixed error
                ' type. The exception object is passed in place of a message.
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                ' This runs on every exit, including success. It shows the critical error only if
                ' the abort flag has been set.
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        Public Sub ToProductIDSelectorButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when button <ToProductIDSelectorButton> is clicked

            With Me._cfg.Fields
                ' No Try-Catch here, this allows exceptions to be handled in the Click section one level up due to the fact that
                ' this is an overload called by the user instigating a click of this button

                ' Fields Layer involved: Main (dependency source), Main (dependency source), Parameter

                Dim selectorResult As ScreenResult

                ' The picker is limited to active products of the current product type and opens
                ' with nothing preselected. When ProductTypeID is Nothing, the Product Type
                ' handler sets the picker button to ViewOnly so the filter has a value.
                selectorResult = MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters With {.Main_ProductTypeID = Me._cfg.Fields.ProductTypeID, .ProductID = Nothing, .Main_IsActive = True})

                ' Any result other than Cancel is treated as a confirmed pick, and its Fields are
                ' cast to the Product selector's Fields type.
                If selectorResult.Result <> DialogResult.Cancel Then
                    Dim lastToProductID As Integer? = .ToProductID

                    ' Events are suppressed while the ID and its display text are set, so the
                    ' change handler is not raised from these assignments. It is raised once,
                    ' explicitly, below.
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ToProductID = CType(selectorResult.Fields, Global.QUAVIRA.Main.Screens.Product.Selector.Fields).ProductID
                    .ToProductIDSelector.Value = CType(selectorResult.Fields, Global.QUAVIRA.Main.Screens.Product.Selector.Fields).ProductFullName
                    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

                    ' With a Nullable Integer, <> yields Nothing when either side is Nothing, and
                    ' If treats that as False. The two extra clauses catch a change to or from
                    ' Nothing. Picking the same product again raises no change and does not mark
                    ' the screen dirty.
                    If lastToProductID <> .ToProductID OrElse (Not lastToProductID.HasValue AndAlso .ToProductID.HasValue) OrElse (lastToProductID.HasValue AndAlso Not .ToProductID.HasValue) Then Me._cfg.BusinessLogic.ToProductIDSelector_TextChanged(sender, e)
                End If

            End With

        End Sub

        Public Sub ProductTypeID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when DataField 'ProductTypeID' is changed

            Try
                With Me._cfg.Fields
                    ' The target product is cleared only after initial load. Loading a saved line
                    ' therefore keeps its stored ToProductID, while a later change of type drops a
                    ' product that may not match the new type.
                    If Me._cfg.IsInitialised Then
                        ' Actions to be taken when the field is changed after initial data load, e.g. drop-down or entered by the user

                        .ToProductID = Nothing
                        .ToProductIDSelector.Value = Nothing
                    End If

                    ' Prevent the Product Selector button from being pressed if the <Product Type> is blank
                    If .ProductTypeID.HasValue Then .ToProductIDSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Full Else .ToProductIDSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ViewOnly
                    .ToProductIDSelector_Button.ControlPermissions.ApplyPermissionType()
                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        Public Sub BottlingCostExcVATTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when DataField 'BottlingCostExcVAT' is changed

            Try
                With Me._cfg.Fields
                    ' Any edit marks the data dirty before permissions are refreshed. Save can
                    ' only become enabled once something has changed.
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Undefined, Nothing)
                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        Public Sub MiscCostExcVATTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when DataField 'MiscCostExcVAT' is changed

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Undefined, Nothing)
                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when DataField 'Notes' is changed

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Undefined, Nothing)
                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        Public Sub ToItemQtyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when DataField 'ToItemQty' is changed

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Undefined, Nothing)
                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        Public Sub ToRotationNoTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when DataField 'ToRotationNo' is changed

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Undefined, Nothing)
                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        Public Sub ToProductIDSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when DataField 'ToProductID' is changed

            Try
                With Me._cfg.Fields
                    Me._cfg.DataBinder.IsDirty = True
                    Me.Main_RefreshControlPermissions(UserInteractionType.Undefined, Nothing)
                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' The Static variable holds the dirty state seen on the previous call, once per instance
        ''' of this class. The Save button is driven directly by isDirty and isValid.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Refresh the controls in the screen that are to be enabled / disabled on a Main level (e.g. Save, Update, Add, CPO, Invoice buttons, etc.)

            Static lastControlPermissionIsDirtyFlag As Boolean

            With Me._cfg.Fields

                Dim saveButtonDataPermission As WinForms.Security.PermissionType
                Dim cancelButtonDataPermission As WinForms.Security.PermissionType

                Dim isDirty As Boolean = Me._cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                ' Is the "IsValid" function to be factored in?
                If Me.Main_IsValid = False Then isValid = False

                ' If the dirty status of the data layer or the active child data layer has been toggled...
                If isDirty <> lastControlPermissionIsDirtyFlag Then
                    ' Cache the last IsDirty state
                    lastControlPermissionIsDirtyFlag = isDirty

                    If isDirty Then
                        saveButtonDataPermission = WinForms.Security.PermissionType.ViewOnly
                        cancelButtonDataPermission = WinForms.Security.PermissionType.Disabled
                    Else
                        saveButtonDataPermission = WinForms.Security.PermissionType.Full
                        cancelButtonDataPermission = WinForms.Security.PermissionType.Full
                    End If
                End If

                ' Control Buttons - Save
                ' If there has been a data change in one of the child data binders the Save button should be enabled if the child data binder is dirty, regardless of the status of the main data binder
                If isDirty AndAlso isValid Then
                    ' Save is enabled only when the data is dirty and every required field is
                    ' filled. Editing one field while another required field is empty leaves Save
                    ' disabled.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Full
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                End If

                ' Control Buttons - Cancel
                If Not isDirty Then
                    ' If the screen is clean - reset the caption
                    .MainCancelButton.ResetCaption()
                Else
                    ' If the screen is dirty (implying the data layer or a child data layer is dirty) - set the caption to the alternate caption
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel stays enabled in both states. Only its caption changes, to "&Cancel"
                ' while the data is dirty.
                Me._cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Full

            End With

        End Sub


        ''' <summary>
        ''' These are the fields required before a save. ToRotationNo and Notes are optional. The
        ''' checks stop at the first missing value.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            ' Determines if indicators for key fields are satisfied enough for the data layer to be considered dirty

            With Me._cfg.Fields
                If .BondedPickListID Is Nothing Then Return False
                If .FromStockLocationID Is Nothing Then Return False
                If .ProductID Is Nothing Then Return False
                If .BottlingCostExcVATTextBox.Value Is Nothing Then Return False
                If .MiscCostExcVATTextBox.Value Is Nothing Then Return False
                If .ToItemQtyTextBox.Value Is Nothing Then Return False
                If .ToProductID Is Nothing Then Return False
            End With

            Return True

        End Function

        Protected Function GetState() As State
            ' Populates a structure to determine the state of specific fields to be returned to the calling routine
            ' (The presence of the options to call this routine by reference to the proposed state configuration 
            ' and also return by value the current state are provided in case multiple permissions on a single
            ' control combinations proves difficult to manage.  Currently only the latter is in effect)
            With Me._cfg.Fields
                ' The first two flags are always opposite: no BondedPickListItemID means the line
                ' has not been saved yet. ExactMatch against True means an IsConfirmed of Nothing
                ' counts as not confirmed.
                Return New State(.BondedPickListItemID Is Nothing,
                                             .BondedPickListItemID IsNot Nothing,
                                             QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(.IsConfirmed, New Boolean?(True)))
            End With

        End Function

        Public Sub RefreshState()
            ' Determines the state of a screen based on the existing mode (e.g. UseForDrillDown, UseForSelector) and the state of
            ' specific fields and adjusts the permission levels on controls accordingly
            Try
                With Me._cfg.Fields
                    ' Obtain the present state
                    Me._currentState = Me.GetState

                    ' Clear existing permission types
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Permissions are reset before the confirmed rules are applied. A line that is
                    ' no longer confirmed then does not keep an earlier ViewOnly. Notes is not
                    ' managed here.
                    .BottlingCostExcVATTextBox.ControlPermissions.ResetState()
                    .MiscCostExcVATTextBox.ControlPermissions.ResetState()
                    .ToItemQtyTextBox.ControlPermissions.ResetState()
                    .ToRotationNoTextBox.ControlPermissions.ResetState()
                    .ToProductIDSelector.ControlPermissions.ResetState()
                    .ToProductIDSelector_Button.ControlPermissions.ResetState()

                    ' isConfirmed
                    If Me._currentState.IsConfirmed Then .BottlingCostExcVATTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ViewOnly
                    ' A confirmed line locks every costed and quantity field, the target product
                    ' and its picker button, and the rotation number.
                    If Me._currentState.IsConfirmed Then .MiscCostExcVATTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ViewOnly
                    If Me._currentState.IsConfirmed Then .ToItemQtyTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ViewOnly
                    If Me._currentState.IsConfirmed Then .ToProductIDSelector.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ViewOnly
                    If Me._currentState.IsConfirmed Then .ToProductIDSelector_Button.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ViewOnly
                    If Me._currentState.IsConfirmed Then .ToRotationNoTextBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ViewOnly

                    ' Calculate the permission type from the critical components (Data, State, Dependency, Modal)
                    .BottlingCostExcVATTextBox.ControlPermissions.ApplyPermissionType()
                    ' ApplyPermissionType must come after all components have been set. Changing a
                    ' State or Dependency permission later has no visible effect until it is
                    ' applied again.
                    .MiscCostExcVATTextBox.ControlPermissions.ApplyPermissionType()
                    .ToItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                    .ToRotationNoTextBox.ControlPermissions.ApplyPermissionType()
                    .ToProductIDSelector.ControlPermissions.ApplyPermissionType()
                    .ToProductIDSelector_Button.ControlPermissions.ApplyPermissionType()

                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch e2 As QUAVIRA.Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(e2.ErrorType, e2.Message, Nothing, e2.ParameterText, e2.UserErrorMessage, Nothing)

            Catch ex As Exception
                Me._cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg, Nothing)
            End Try
        End Sub


        ''' <summary>
        ''' Save is skipped when the button is not Full or when pre-save fails. The reload below
        ''' happens only after Main_Save returns True.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when button <MainSaveButton> is clicked
            ' Attempts to perform a Save on the data layer / active child data layer.  
            ' Upon successful save, a refresh (of data) on the data layer / active child data layer is carried out

            Dim beginClose As Boolean = True
            Dim beginRefresh As Boolean = True
            Dim oneOrMoreTablesSaved As Boolean = False

            With Me._cfg.Fields
                ' Do not save if the control's permission isn't set
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Full Then Exit Sub

                ' Call the DataBinders for all treeview datasets to perform actions necessary before attempting to save
                If Me._cfg.DataBinder.Main_PreSave() = False Then Exit Sub

                ' Call the Datalayer's Save routine
                beginClose = Me._cfg.DataBinder.Main_Save

                If beginClose Then oneOrMoreTablesSaved = True

                ' Close screen controls and consequently the context in which they're used
                If beginClose And beginRefresh Then
                    ' Close-on-save takes priority. Neither refresh runs while the dialog result
                    ' is being set.
                    If Me._cfg.IsCloseOnSave Then
                        Me._cfg.DialogForm.DialogResult = DialogResult.OK

                    ElseIf Not Me._cfg.IsResetOnSave Then
                        ' Process a virtual refresh after first establishing a spawnParameter with the new key
                        Me._cfg.IsInitialised = False
                        ' IsInitialised is cleared first, so the ProductTypeID change raised
                        ' during the reload does not wipe the saved target product. The current
                        ' key is passed in so the refresh reloads this line, including a line that
                        ' was new before the save.
                        Me._cfg.SpawnParameters.BondedPickListItemID = .BondedPickListItemID
                        Me._cfg.Refresh()
                    End If
                End If

                ' Retrieve the original data for the screen again as though the screen was being loaded for the first time
                If beginClose And beginRefresh Then
                    ' Reset-on-save reloads with the spawn parameters as they stand, as though the
                    ' screen were opened again.
                    If Me._cfg.IsResetOnSave Then
                        Me._cfg.IsInitialised = False
                        Me._cfg.Refresh()
                    End If
                End If

            End With

        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Called when button <CancelButton> is clicked

            With Me._cfg.Fields
                ' Cancel only sets the dialog result. Nothing is saved, and unsaved edits are left
                ' to the caller to discard.
                Me._cfg.DialogForm.DialogResult = DialogResult.Cancel

            End With

        End Sub

    End Class
End Namespace
