' Drives a product selection details screen: it handles keyboard shortcuts, field and grid edits,
' and the save, cancel and delete buttons, all through the screen configuration held in _cfg. Each
' edit marks the data binder or the grid dirty and then calls Main_RefreshControlPermissions. That
' method combines the dirty state with Main_IsValid, Grid_IsValid and Grid_RowIsValid to lock
' other windows, lock controls and enable Save or Cancel. Saving runs pre-save, then the main
' save, then the grid save, and reloads either the whole screen or just the grid. Most event
' handlers route exceptions to SetAbortAndClose and let the main form report the critical error.
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers


Namespace ProductSelection.Details

Partial Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration giving access to Fields, DataBinder and the screen itself; set once by
    ''' the constructor and shared by every handler.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Filled by RefreshState; stays Nothing until that method has run.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Dirty state seen by the previous Main_RefreshControlPermissions call, kept so modal locking
    ''' changes only when dirtiness flips; it starts False, so a refresh on a clean record leaves
    ''' modal settings alone.
    ''' </summary>
    Private m_bRecordIsDirty As Boolean

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub


    Public Sub ADDPRODUCTSELECTIONBUTTON_Click(sender As System.Object, e As System.EventArgs)


        With _cfg.Fields

            ' Opens a new instance of this screen type with default spawn parameters rather than
            ' acting on the current record.
            App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters(), False)

        End With

    End Sub


    ''' <summary>
    ''' F7/F8 move focus backward/forward, F12/F11 only focus Save/Cancel, and Alt+S/Alt+C also run
    ''' the click handlers; the button shortcuts act only while the Main tab is selected.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try
            With _cfg

                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainSaveButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S is gated on the Save button's current permission being Complete;
                    ' MainSaveButton_Click repeats that same check.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Complete Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainCancelButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' CancelButton_Click has no permission check of its own, so this test is the
                    ' only gate for Alt+C.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Complete Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End If

            End With
        Catch Ex As QUAVIRA.Common.Structures.ScreenDataException
            ' Screen data exceptions carry their own error type and user message; any other
            ' exception is recorded with a fixed error type and the exception itself.
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, , Ex.ParameterText, Ex.UserErrorMessage)
        Catch Ex As Exception
            _cfg.SetAbortAndClose(19, , Ex)
        Finally
            ' Runs after either catch, so any abort flagged here or earlier is escalated to the
            ' main form.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#Region " Grid Events "


    ''' <summary>
    ''' Initialises the grid on first use, then reloads it when the screen is not yet initialised,
    ''' the grid is dirty, or Grid_DATA is not valid; e.g. an initialised screen with a clean grid
    ''' and valid Grid_DATA skips the reload.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' After a reload the grid's dependency permission is opened to Complete.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Complete
        End If

    End Sub

    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

        ' Recomputes the row's cached COLUMN_ISVALID flag, which Grid_IsValid later scans, before
        ' permissions are re-evaluated for a grid interaction.
        If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)

    End Sub


    Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields

            ' A new row, with neither ProductID nor ParentProductID set, is tied to the product
            ' open on the screen the first time one of its cells is edited.
            If row.Value(Fields.Grid_Columns.ProductID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.ParentProductID) Is Nothing Then
                row.Value(Fields.Grid_Columns.ParentProductID) = .ProductID
            End If

            Select Case column.ColumnName

                Case Fields.Grid_Columns.ProductID.ColumnName
                    ' The product combo is rebound from the cached simple product list only when
                    ' the row has no product chosen yet; a failed cache lookup throws, and nothing
                    ' in this method catches it.
                    If row.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
                        Dim cacheitem As CacheItem = DataLayer.Product_SimpleList.Get(True)

                        If Not cacheitem.Success Then
                            Throw New QUAVIRA.Common.Structures.ScreenDataException(cacheitem)
                        End If

                        .Grid.RebindCombo(cacheitem.Data)

                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Works on the grid's current row, not on the row argument.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        Dim cfg As Configuration = _cfg

        With cfg

            Select Case buttonName
                Case "GRID_DELETEBUTTON"


                    ' An existing (not added) row with no ProductID is refused with a message and
                    ' nothing changes.
                    If Not .Fields.Grid.CurrentRow.IsAdded Then

                        If .Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.ProductID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Exit Sub
                        End If
                    End If

                    ' Rows without a ProductID are removed outright; other rows only toggle
                    ' COLUMN_ISDELETED, so a second press undeletes the row.
                    If .Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.ProductID) Is Nothing OrElse .Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.ProductID) Is DBNull.Value Then
                        .Fields.Grid.DeleteCurrentRow()
                    Else
                        .Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Fields.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    ' Repaints, marks the grid dirty and reuses Grid_GridChanged to revalidate the
                    ' row and refresh permissions.
                    .Fields.Grid.RepaintCurrentRow()
                    .Fields.Grid.IsDirty = True
                    Grid_GridChanged(.Fields.Grid, .Fields.Grid.CurrentRow)

            End Select
        End With

    End Sub

    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        Dim cfg As Configuration = _cfg

        With cfg

            ' Reacts only to clicks on the error button column of a row whose error flag is set,
            ' showing its stored error text or a fallback message.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG), Boolean) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End With

    End Sub

#End Region


#Region " Field Events "


    ''' <summary>
    ''' Any edit marks the data binder dirty and refreshes permissions as a combo/checkbox
    ''' interaction, which locks the grid while the record is dirty.
    ''' </summary>
    Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ComboOrCheckbox)


            End With
        Catch Ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, , Ex.ParameterText, Ex.UserErrorMessage)
        Catch Ex As Exception
            _cfg.SetAbortAndClose(19, , Ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    Public Sub LongTastingNoteTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                ' Text edits are reported as ComboOrCheckbox too, so the grid, not the text boxes,
                ' receives the modal permission.
                Main_RefreshControlPermissions(UserInteractionType.ComboOrCheckbox)


            End With
        Catch Ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, , Ex.ParameterText, Ex.UserErrorMessage)
        Catch Ex As Exception
            _cfg.SetAbortAndClose(19, , Ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    Public Sub ProductNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ComboOrCheckbox)


            End With
        Catch Ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, , Ex.ParameterText, Ex.UserErrorMessage)
        Catch Ex As Exception
            _cfg.SetAbortAndClose(19, , Ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    Public Sub ShortTastingNoteTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.ComboOrCheckbox)


            End With
        Catch Ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, , Ex.ParameterText, Ex.UserErrorMessage)
        Catch Ex As Exception
            _cfg.SetAbortAndClose(19, , Ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region " Event Handling "


    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim ActivePermission As PermissionType
        Dim InActivePermission As PermissionType

        With _cfg.Fields

            ' The record counts as dirty when either the bound fields or the grid have unsaved
            ' changes.
            Dim bRecordIsDirty As Boolean = _cfg.DataBinder.IsDirty
            If _cfg.Fields.Grid.IsDirty Then bRecordIsDirty = True

            ' Both validators always run; either one failing makes the record invalid.
            Dim IsValid As Boolean = True
            If Not Main_IsValid() Then IsValid = False
            If Not Grid_IsValid() Then IsValid = False

            '' Amend Modal settings
            If bRecordIsDirty <> m_bRecordIsDirty Then

                ' Only reached when dirtiness changes. On the first edit (False to True) the main
                ' form becomes modal, other windows and menus drop to Enquiry and the Add and
                ' Delete buttons to None; when the record is clean again everything returns to
                ' Complete.
                m_bRecordIsDirty = bRecordIsDirty
                App.MainForm.IsModal = bRecordIsDirty

                If bRecordIsDirty Then
                    ActivePermission = PermissionType.Enquiry
                    InActivePermission = PermissionType.None
                Else
                    ActivePermission = PermissionType.Complete
                    InActivePermission = PermissionType.Complete
                End If

                App.MainForm.SetNonActiveWindows(ActivePermission)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = ActivePermission
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = ActivePermission

                .AddProductSelectionButton.ControlPermissions.ModalPermissionType = InActivePermission
                .DeleteButton.ControlPermissions.ModalPermissionType = InActivePermission

                ' The interaction type picks which controls get the modal permission: a grid edit
                ' sets the header fields, a field edit sets the grid, and a cancel sets both.
                If userInteractionType = UserInteractionType.Grid Then
                    .IsActiveCheckBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .ItemCostPriceTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .LongTastingNoteTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .ProductNameTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .ShortTastingNoteTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                ElseIf userInteractionType = UserInteractionType.ComboOrCheckbox Then
                    .Grid.ControlPermissions.ModalPermissionType = ActivePermission
                ElseIf userInteractionType = UserInteractionType.Cancel Then
                    .Grid.ControlPermissions.ModalPermissionType = ActivePermission
                    .IsActiveCheckBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .ItemCostPriceTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .LongTastingNoteTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .ProductNameTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                    .ShortTastingNoteTextBox.ControlPermissions.ModalPermissionType = ActivePermission
                End If

            End If

            ' Recomputed on every call, not just on transitions: Save is enabled only when
            ' something is dirty and all validation passes.
            If bRecordIsDirty AndAlso IsValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Complete
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            ' Cancel stays available on a new record (no ProductID) even when nothing has changed,
            ' so an unsaved screen can still be closed.
            If bRecordIsDirty OrElse Not .ProductID.HasValue Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Complete
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.None
            End If

            .Grid.ApplyPermissionType()

        End With

    End Sub


    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            ' The only header rule is that a product name value exists.
            If .ProductNameTextBox.Value Is Nothing Then Return False

            Return True

        End With

    End Function


    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields

            ' A grid with no permission or no data never blocks saving.
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.None OrElse .Grid.Data Is Nothing Then
                Return True
            End If

            ' A row counts as invalid only when its COLUMN_ISVALID flag is False; a null flag
            ' makes the Where condition Nothing, which is not counted.
            Dim DirtyRowExists = (From row As DataRow In .Grid.Data _
                                  Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Any

            ' When no row is flagged but the grid is dirty, the current row is validated directly,
            ' because its flag may not yet reflect an edit in progress.
            If Not DirtyRowExists AndAlso .Grid.IsDirty Then

                Return Grid_RowIsValid(.Grid.CurrentRow(True))

            End If

            Return Not DirtyRowExists

        End With

    End Function

    Public Function Grid_RowIsValid(row As GridRow) As Boolean

        With _cfg.Fields

            ' A missing row is invalid, which also makes Grid_IsValid fail when the grid is dirty
            ' and has no current row.
            If row Is Nothing Then
                Return False
            End If

            ' A row marked deleted is valid whatever its other cells hold, so a half-filled row
            ' can still be deleted and saved.
            If TypeOf row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Is Boolean AndAlso CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
                Return True
            End If

            If row.ValidationValue(Fields.Grid_Columns.ProductID) Is Nothing Then Return False
            If row.ValidationValue(Fields.Grid_Columns.Quantity) Is Nothing Then Return False


            ' Product and quantity are required and quantity must not be negative: a quantity of 0
            ' passes, and -1 fails.
            If row.ValidationValue(Fields.Grid_Columns.Quantity) < 0 Then Return False


            Return True

        End With

    End Function


#End Region

#Region " Button Events "

    Protected Function GetState() As State

        With _cfg.Fields

            ' The first flag (Add) is set when no ProductID exists; the second is its opposite.
            Return New State(Not .ProductID.HasValue,
                .ProductID.HasValue)

        End With

    End Function

    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = GetState()


                ' State permissions are reset before the Add-mode rules are applied, so stale
                ' restrictions from a previous state do not linger.
                .MainTab.ControlPermissions.ResetState()
                .AddProductSelectionButton.ControlPermissions.ResetState()
                .DeleteButton.ControlPermissions.ResetState()


                ' In Add mode the record is not saved yet, so adding selections and deleting are
                ' switched off.
                If _currentState.Add Then .AddProductSelectionButton.ControlPermissions.StatePermissionType = PermissionType.None

                If _currentState.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.None


                .AddProductSelectionButton.ControlPermissions.ApplyPermissionType()
                .DeleteButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch Ex As QUAVIRA.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, , Ex.ParameterText, Ex.UserErrorMessage)
        Catch Ex As Exception
            _cfg.SetAbortAndClose(19, , Ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim Success As Boolean = True
        Dim IsNewRecord As Boolean = True
        Dim DataWasSaved As Boolean = False

        With _cfg.Fields

            ' Guards shortcut and direct calls alike; nothing happens unless Save is currently
            ' enabled.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Complete Then
                Exit Sub
            End If

            '' Return if pre save fails
            If Not _cfg.DataBinder.Main_PreSave() Then
                Exit Sub
            End If

            '' Save Data
            Success = _cfg.DataBinder.Main_Save()

            If Success Then DataWasSaved = True

            If Success Then
                ' IsNewRecord starts True, so after a successful main save the grid save always
                ' runs and its result replaces IsNewRecord.
                If IsNewRecord Then
                    IsNewRecord = _cfg.DataBinder.Grid_Save()
                End If
                If .Grid.IsPartialSuccess Then DataWasSaved = True
                If .Grid.HasError Then
                    ' Builds a message from the grid's error count for display after the grid
                    ' reload.
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            ' If both saves succeed, the whole screen reloads. If the main save succeeds but the
            ' grid save fails, only the grid reloads and its error message is shown. If the main
            ' save fails, nothing reloads.
            If Success And IsNewRecord Then
                _cfg.Refresh()
            Else
                If Success Then
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                    End If
                End If
            End If

        End With

    End Sub
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            ' For a record that was never saved, the binder's dirty flag is cleared and
            ' permissions are refreshed as a cancel, which releases the modal lock before the
            ' screen closes.
            If Not .ProductID.HasValue Then

                _cfg.DataBinder.IsDirty = False
                Main_RefreshControlPermissions(UserInteractionType.Cancel)
                App.MainForm.CloseScreen(_cfg)

            Else
                ' For a saved record, grid counts are cleared before the screen reloads from the
                ' database.
                .Grid.ResetCounts()
                _cfg.Refresh()
            End If

        End With


    End Sub

    Public Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields


            ' Deletion needs a Yes confirmation. The screen closes only when the data binder
            ' reports the delete succeeded; otherwise it stays open.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then

                Dim DataWasSaved As Boolean = False

                DataWasSaved = _cfg.DataBinder.Delete()

                '' If data saved then close the screen
                If DataWasSaved Then
                    App.MainForm.CloseScreen(_cfg)
                End If
            End If

        End With

    End Sub


    Friend Sub Grid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            '' Remove added rows that are not valid
            If Not Grid_IsValid() AndAlso .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then
                .Grid.DeleteCurrentRow()
            End If

        End With

    End Sub

#End Region

End Class


End Namespace
