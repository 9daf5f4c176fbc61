' Handles the product price import screen's events: opening the import editor, committing or
' cancelling the staged import, loading the valid and invalid grids, and setting the commit
' button's state. Custom-method handlers only log an exception and leave the screen open.
' Data-layer, key and state handlers send a ScreenDataException or any other exception to
' _cfg.SetAbortAndClose, and their Finally block passes an aborted screen to
' MainForm.ScreenCriticalError. A grid is reloaded only when the screen is not yet initialised,
' the grid is dirty or its cached data is no longer valid. RefreshState runs at the end of every
' Configuration.Refresh, so permissions track the latest row counts.
Option Explicit On
Option Infer On
Option Strict On

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Imports QUAVIRA.Main.Screens.ExcelImport_ProductPrice

Namespace ProductPriceImport.Details

    ''' <summary>
    ''' Event handlers and state-driven permissions for the product price import screen. Custom
    ''' code is called through _cfg.CustomMethods, and each result is stored on
    ''' _cfg.CustomMethodResult before any message is shown.
    ''' </summary>
    Public Class BusinessLogic

#Region "Member Variables"

        ''' <summary>
        ''' The owning Configuration, passed in when Configuration.Initialise builds this object;
        ''' every handler reaches fields, DataBinder and custom methods through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region ' Member Variables



        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Tabs Code"
        ''' <summary>
        ''' Switching tabs reruns the whole Configuration.Refresh, which loads only the grid on the
        ''' tab now selected and then recomputes state.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            _cfg.Refresh()
        End Sub
#End Region ' Tabs Code

#Region "General Controls Code"
        ''' <summary>
        ''' Opens the Editor screen with empty spawn parameters; a Cancel result ends here, and any
        ''' other result hands the editor's Fields to the PostNav custom method.
        ''' </summary>
        Public Sub EDITEXCELIMPORT_PRODUCTPRICEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim res = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters)
                If res.Result = DialogResult.Cancel Then
                    Return
                End If
                Try
                    ' DirectCast requires res.Fields to be an Editor.Fields instance, since the
                    ' dialog was opened with Editor.Configuration.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.EDITEXCELIMPORT_PRODUCTPRICEBUTTON_PostNav(sender, e, DirectCast(res.Fields, Editor.Fields))

                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    ' A failing custom method is logged and the screen stays open, unlike the
                    ' abort-and-close path used by the data-layer handlers.
                    MainForm.LogCustomMethodException(ex)
                    Return
                End Try
            End With
        End Sub ' EDITEXCELIMPORT_PRODUCTPRICEBUTTON_Click

        ''' <summary>
        ''' Commit is done entirely by the CommitData custom method; RefreshState decides whether
        ''' this button is enabled at all.
        ''' </summary>
        Public Sub CommitImportedRecordsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CommitData(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    Return
                End Try
            End With
        End Sub ' CommitImportedRecordsButton_Click

        ''' <summary>
        ''' Cancel Import clears the staged rows once the user confirms, then reloads both tabs.
        ''' </summary>
        Public Sub ProductPriceImport_DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                ' Any answer other than Yes leaves the staged rows untouched, and the Finally
                ' block still runs on this early return.
                If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?") <> DialogResult.Yes Then Return

                Dim result = RENNONOR.DataLayer.ProductPriceImport_Delete.Execute()
                If Not result.Success Then
                    ' Only non-validation failures go to the error log; the user is shown the
                    ' error message in either case, and the screen is not aborted.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Runs after a failed delete as well as a successful one, so the selected grid and
                ' the commit button's state are recomputed either way.
                _cfg.Refresh()
            Catch ex As ScreenDataException
                ' The exception's own error type, message, parameter text and user message are
                ' passed through, so the critical-error screen shows what the data layer reported.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Nothing happens here unless one of the catches above set abort-and-close.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region ' General Controls Code

#Region "HotKeys Code"
        ''' <summary>
        ''' F11 and Alt+C return at once, and no other key leads to any action here; exceptions
        ''' still follow the abort-and-close path.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    Select Case e.KeyCode
                        Case Keys.F11
                            Return

                    End Select

                    ' The comparison binds before And, so this reads as Alt held together with the
                    ' C key.
                    If e.Alt And e.KeyCode = Keys.C Then
                        Return
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region ' HotKeys Code

#Region "RefreshGrids"
        ''' <summary>
        ''' Initialises the grid on first use, then reloads it unless all three hold: screen
        ''' initialised, grid not dirty, cached data valid. For example, during the first Refresh
        ''' IsInitialised is still False, so the grid always loads.
        ''' </summary>
        Public Sub RefreshGrids_ProductPrice_ValidImportTab(ByVal sender As Object, ByVal e As EventArgs)
            If Not _cfg.Fields.ProductPrice_ValidImportGrid.IsInitialised Then _cfg.Fields.ProductPrice_ValidImportGrid.Initialise()
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.ProductPrice_ValidImportGrid.IsDirty Then
                If ProductPrice_ValidImportGrid_DATA.IsValid Then Return
            End If
            _cfg.DataBinder.Refresh_ProductPrice_ValidImportGrid()

            ' Set only when the grid is actually reloaded; an early return above leaves the
            ' previous dependency permission in place.
            _cfg.Fields.ProductPrice_ValidImportGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        End Sub
        ''' <summary>
        ''' Same pattern as RefreshGrids_ProductPrice_ValidImportTab, but for the invalid-rows grid, which sits on the
        ''' tab named "Grid".
        ''' </summary>
        Public Sub RefreshGrids_ProductPrice_InvalidImportTab(ByVal sender As Object, ByVal e As EventArgs)
            If Not _cfg.Fields.ProductPrice_InvalidImportGrid.IsInitialised Then _cfg.Fields.ProductPrice_InvalidImportGrid.Initialise()
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.ProductPrice_InvalidImportGrid.IsDirty Then
                ' When this returns early, the DataBinder refresh and the permission line below
                ' are skipped.
                If ProductPrice_InvalidImportGrid_DATA.IsValid Then Return
            End If
            _cfg.DataBinder.Refresh_ProductPrice_InvalidImportGrid()

            _cfg.Fields.ProductPrice_InvalidImportGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        End Sub
#End Region ' RefreshGrids

#Region "Grids Code"
        ''' <summary>
        ''' Button clicks are dispatched by column button name; only the view-error-details button
        ''' has work, and any other name is ignored.
        ''' </summary>
        Public Sub ProductPrice_InvalidImportGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "PRODUCTPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON"

                        Try
                            ' The clicked row is passed to the custom method, which decides what
                            ' error detail to show for it.
                            _cfg.CustomMethodResult = _cfg.CustomMethods.ProductPrice_InvalidImportGrid_ViewErrorDetailsButton_Click(sender, row)
                            If _cfg.CustomMethodResult.HasMessage Then
                                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                            End If

                        Catch ex As Exception
                            MainForm.LogCustomMethodException(ex)
                            Return
                        End Try

                    Case Else
                        Return
                End Select
            End With
        End Sub ' ProductPrice_InvalidImportGrid_ButtonClick


        Friend Sub ProductPrice_InvalidImportGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click acts as the view-error-details button when that column is
                ' Enabled, or ReadOnly and neither a data action nor modal. For example, a
                ' ReadOnly button marked as a data action ignores the double-click.
                If (CInt(Fields.ProductPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.ControlPermissions.CurrentPermissionType) = CInt(CloudStreet.WinForms.Security.PermissionType.Enabled)) OrElse (CInt(Fields.ProductPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.ControlPermissions.CurrentPermissionType) = CInt(CloudStreet.WinForms.Security.PermissionType.ReadOnly) AndAlso (Not Fields.ProductPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.IsDataAction AndAlso Not Fields.ProductPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.ControlPermissions.IsModal)) Then
                    ProductPrice_InvalidImportGrid_ButtonClick(sender, "PRODUCTPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON", row)
                End If
            End With
        End Sub

#End Region ' Grids Code

#Region "State/Permissions"

        ''' <summary>
        ''' ResetState comes first so a Disabled state set in an earlier refresh cycle does not
        ''' persist after the row counts change.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' reset any permissions changes which may have happened earlier in the refresh cycle
                    .ProductPrice_ValidImportTab.ControlPermissions.ResetState()
                    .ProductPrice_InvalidImportTab.ControlPermissions.ResetState()
                    .CommitImportedRecordsButton.ControlPermissions.ResetState()

                    ' Set the permissions
                    If GeneralHelpers.GreaterThan(.INVALIDROWSCOUNT, 0) Then .CommitImportedRecordsButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    ' Both rules write the same Disabled state, so either one alone disables
                    ' Commit; neither turns it back on, which is why the reset above is needed.
                    If GeneralHelpers.ExactMatch(.VALIDROWSCOUNT, 0) Then .CommitImportedRecordsButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                    ' Set resultant permission type
                    .CommitImportedRecordsButton.ControlPermissions.ApplyPermissionType()
                    ' The tabs get no state rule of their own but are reset and reapplied, so
                    ' their resulting permission reflects only the current cycle.
                    .ProductPrice_ValidImportTab.ControlPermissions.ApplyPermissionType()
                    .ProductPrice_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End Sub

#End Region ' State/Permissions

    End Class ' BusinessLogic

End Namespace
