' Handles the supplier price import screen's events and refreshes its grids and permissions, all
' through the Configuration passed to the constructor. Button and grid handlers pass the work to
' CustomMethods and show any user message from the result, which they store in the shared
' Configuration.CustomMethodResult. Exceptions from custom methods are only logged and do not
' close the screen. Each grid refresh method rebinds one grid, but skips the rebind once the
' screen is initialised, the grid is clean and its cached data is valid. RefreshState turns the
' valid and invalid row counts into a State and derives the commit button's permission from it.
Option Explicit On
Option Infer On
Option Strict On

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Imports QUAVIRA.Main.Screens.ExcelImport_SupplierPrice

Namespace SupplierPriceImport.Details

    Public Class BusinessLogic

#Region "Member Variables"

        Private ReadOnly _cfg As Configuration

#End Region ' Member Variables

#Region "State"

        ''' <summary>
        ''' Holds the snapshot from the most recent RefreshState call; as a Structure it starts with
        ''' both flags False until that method first runs.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region ' State


        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Tabs Code"
        ''' <summary>
        ''' Wired to the tab control's TabChanged event, so each tab switch runs a full
        ''' Configuration.Refresh, which rebinds the newly selected tab's grid and recomputes
        ''' permissions.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            _cfg.Refresh()
        End Sub
#End Region ' Tabs Code

#Region "General Controls Code"
        Public Sub EDITEXCELIMPORT_SUPPLIERPRICEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Opens the editor with fresh spawn parameters; a Cancel result ends the handler
                ' before any custom code runs.
                Dim res = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters)
                If res.Result = DialogResult.Cancel Then
                    Return
                End If
                Try
                    ' The editor's Fields from the dialog result go to the post-navigation custom
                    ' method, and its result overwrites the shared CustomMethodResult that
                    ' Configuration.Refresh also writes.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.EDITEXCELIMPORT_SUPPLIERPRICEBUTTON_PostNav(sender, e, DirectCast(res.Fields, Editor.Fields))

                    If _cfg.CustomMethodResult.HasMessage Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    ' Custom-method failures are only logged here, whereas KeyDown and
                    ' RefreshState go through SetAbortAndClose.
                    MainForm.LogCustomMethodException(ex)
                    Return
                End Try
            End With
        End Sub ' EDITEXCELIMPORT_SUPPLIERPRICEBUTTON_Click

        Public Sub CommitImportedRecordsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' The commit itself is left to CommitData; RefreshState disables this button
                    ' whenever either State flag is True.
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
#End Region ' General Controls Code

#Region "HotKeys Code"
        ''' <summary>
        ''' F11 and Alt+C both end the handler early; because = binds tighter than And in VB, the
        ''' second test reads as e.Alt And (KeyCode = C).
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    Select Case e.KeyCode
                        Case Keys.F11
                            Return

                    End Select

                    If e.Alt And e.KeyCode = Keys.C Then
                        Return
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException keeps its own error type and messages, and any other
                ' exception is recorded as a custom-code failure. Finally escalates to
                ' MainForm.ScreenCriticalError whenever the abort flag is set.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.CustomCodeUnhandledException, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region ' HotKeys Code

#Region "RefreshGrids"
        Public Sub RefreshGrids_ValidTab(ByVal sender As Object, ByVal e As EventArgs)
            ' The grid is initialised lazily, on its first refresh.
            If Not _cfg.Fields.SupplierPrice_ValidImportGrid.IsInitialised Then _cfg.Fields.SupplierPrice_ValidImportGrid.Initialise()
            ' The rebind is skipped only when all three hold: ShowScreen has finished, the grid
            ' has no pending changes and its cached data is valid. During the first Refresh,
            ' IsInitialised is still False, so the grid always rebinds.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.SupplierPrice_ValidImportGrid.IsDirty Then
                If SupplierPrice_ValidImportGrid_DATA.IsValid Then Return
            End If
            _cfg.DataBinder.Refresh_SupplierPrice_ValidImportGrid()

            _cfg.Fields.SupplierPrice_ValidImportGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        End Sub
        ''' <summary>
        ''' Serves the "Grid" tab, which holds the invalid-rows grid, and uses the same skip rule as
        ''' RefreshGrids_ValidTab.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            If Not _cfg.Fields.SupplierPrice_InvalidImportGrid.IsInitialised Then _cfg.Fields.SupplierPrice_InvalidImportGrid.Initialise()
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.SupplierPrice_InvalidImportGrid.IsDirty Then
                If SupplierPrice_InvalidImportGrid_DATA.IsValid Then Return
            End If
            _cfg.DataBinder.Refresh_SupplierPrice_InvalidImportGrid()

            _cfg.Fields.SupplierPrice_InvalidImportGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        End Sub
#End Region ' RefreshGrids

#Region "Grids Code"
        ''' <summary>
        ''' Dispatches grid button clicks by button name. Only the view-error-details button is
        ''' handled, with the clicked row passed to its custom method; any other name returns
        ''' without action.
        ''' </summary>
        Public Sub SupplierPrice_InvalidImportGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "SUPPLIERPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON"

                        Try
                            _cfg.CustomMethodResult = _cfg.CustomMethods.SupplierPrice_InvalidImportGrid_ViewErrorDetailsButton_Click(sender, row)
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
        End Sub ' SupplierPrice_InvalidImportGrid_ButtonClick


        Friend Sub SupplierPrice_InvalidImportGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click counts as a click on the view-error-details button when that
                ' column is Enabled, or when it is ReadOnly and neither a data action nor modal. A
                ' Disabled button makes the double-click do nothing.
                If (CInt(Fields.SupplierPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.ControlPermissions.CurrentPermissionType) = CInt(CloudStreet.WinForms.Security.PermissionType.Enabled)) OrElse (CInt(Fields.SupplierPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.ControlPermissions.CurrentPermissionType) = CInt(CloudStreet.WinForms.Security.PermissionType.ReadOnly) AndAlso (Not Fields.SupplierPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.IsDataAction AndAlso Not Fields.SupplierPrice_InvalidImportGrid_Columns.ViewErrorDetailsButton.ControlPermissions.IsModal)) Then
                    SupplierPrice_InvalidImportGrid_ButtonClick(sender, "SUPPLIERPRICE_INVALIDIMPORTGRID_VIEWERRORDETAILSBUTTON", row)
                End If
            End With
        End Sub

#End Region ' Grids Code

#Region "State/Permissions"

        ''' <summary>
        ''' The first flag comes from GreaterThan(INVALIDROWSCOUNT, 0) and the second from
        ''' ExactMatch(VALIDROWSCOUNT, 0).
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State( _
                        GeneralHelpers.GreaterThan(.INVALIDROWSCOUNT, 0), _
                        GeneralHelpers.ExactMatch(.VALIDROWSCOUNT, 0))
            End With
        End Function

        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Set the instance variables
                    _currentState = GetState()

                    ' reset any permissions changes which may have happened earlier in the refresh cycle
                    .ValidTab.ControlPermissions.ResetState()
                    .GridTab.ControlPermissions.ResetState()
                    .CommitImportedRecordsButton.ControlPermissions.ResetState()

                    ' Set the permissions
                    If _currentState.InvalidRowsCount_GreaterThanZero Then .CommitImportedRecordsButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    ' Either flag alone disables the commit button: a State of (True, False) or
                    ' (False, True) disables it, while (False, False) leaves the reset permission
                    ' in place. The apply calls come after both checks so that the combined result
                    ' takes effect.
                    If _currentState.ZeroValidRowsCount Then .CommitImportedRecordsButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                    ' Set resultant permission type
                    .CommitImportedRecordsButton.ControlPermissions.ApplyPermissionType()
                    .ValidTab.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                ' Uses the same escalation as KeyDown; the abort flag is checked in Finally even
                ' when no exception occurred.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenErrorType.CustomCodeUnhandledException, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End Sub

#End Region ' State/Permissions

    End Class ' BusinessLogic

End Namespace
