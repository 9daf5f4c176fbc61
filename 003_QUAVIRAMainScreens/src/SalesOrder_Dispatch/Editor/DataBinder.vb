Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings

Namespace SalesOrder_Dispatch.Editor
''' <summary>
''' Moves sales order data between the data layer, the Fields object and the screen controls, and
''' tracks whether the user has made unsaved changes.
''' </summary>
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        ' set the config ref and set the incoming parameters
        _cfg = configuration
        IsDirty = False
    End Sub

#Region "Datasource related methods and other heavy membership"

    ''' <summary>
    ''' Throws ScreenDataException when the load fails, and also when it returns other than exactly
    ''' one row, so later reads can assume a single row.
    ''' </summary>
    Private Sub LoadScreenData()
        Dim screenFields As Fields = _cfg.Fields

        ' -- If we are editing a sales_order, go get the item
        '    so we can populate the screen
        If screenFields.SalesOrderID.HasValue Then
            Dim ci As DAL.Framework.CacheItem = RENNONOR.DataLayer.SalesOrder_Editor.Get(screenFields.SalesOrderID)
            If Not ci.Success Then Throw New Common.Structures.ScreenDataException(ci)
            If Not ci.IsSingleRow Then Throw New Common.Structures.ScreenDataException(ci, True)
            SCREENDATA.CacheItem = ci
        Else
            ' Clearing the shared item means the controls cannot show data left over from an
            ' earlier order.
            SCREENDATA.CacheItem = Nothing
        End If

        screenFields = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Control values are written with events suppressed, so loading them does not run the screen's
    ''' event code.
    ''' </summary>
    Public Sub RefreshControls()

        Dim screenFields As Fields = _cfg.Fields

        ' -- Set the suppress events flag to true to prevent event code executing
        WFSV.IsSuppressEvents = True
        Try

        ' -- Preset some values
        If Not _cfg.IsInitialised Then
            ' Presets run only before the screen is initialised; later refreshes keep the values
            ' already on the fields.
            screenFields.ClientID = Nothing
            screenFields.SalesOrderID = Nothing
            screenFields.DispatchQty = Nothing
            screenFields.IsSaleProcess = False
            screenFields.Notes = Nothing
            screenFields.SalesOrderLineID = Nothing

            screenFields.ClientNameTextBox.Value = Nothing
            screenFields.SalesOrderNoTextTextBox.Value = Nothing

            ' Retrieve the Spawn Call Value...
            screenFields.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
        End If

        ' -- Load up the screen datasource
        LoadScreenData()

        ' The suppress flag must be cleared before this early exit, or event code would stay
        ' switched off.
        If _cfg.IsAbortAndClose Then
            ' -- Set the suppress events flag to false now we have finished
            WFSV.IsSuppressEvents = False
            Exit Sub
        End If

        ' Return the values to the controls

        If screenFields.SalesOrderID IsNot Nothing Then
            ' Read only when an order ID is set, because CacheItem is Nothing otherwise.
            screenFields.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder_Editor.Fields.ClientID, True)
        End If

        If screenFields.SalesOrderID IsNot Nothing Then
            If Not _cfg.IsInitialised Then
                    screenFields.IsSaleProcess = False
                End If
        Else
            If Not _cfg.IsInitialised Then
                    screenFields.IsSaleProcess = False
                End If
        End If

        If screenFields.SalesOrderID IsNot Nothing Then screenFields.ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder_Editor.Fields.ClientName, True)
        If screenFields.SalesOrderID IsNot Nothing Then screenFields.SalesOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder_Editor.Fields.SalesOrderNoText, True)

        Finally
        ' -- Set the suppress events flag to false now we have finished
        WFSV.IsSuppressEvents = False
        End Try

        ' Values loaded from the data layer are not user edits, so the dirty flag is cleared after
        ' binding.
        Me.IsDirty = False

        screenFields = Nothing

    End Sub

    ''' <summary>
    ''' Set the field initial values. This method allows our infrastructure 
    ''' to reset the dirty bit when changes occur to controls tagged to.
    ''' </summary>
    ''' <remarks>We will need this for screens with controls
    ''' not tagged to a field.</remarks>
    Public Sub SetControlInitialValues()
    End Sub

#Region "Save related methods"

    ''' <summary>
    ''' Shows all collected messages in one box, one per line, and returns False if there are any.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        Dim screenFields As Fields = _cfg.Fields
        Dim messages As New List(Of String)

        ' -- Quit if we have any validation messages
        If messages.Count > 0 Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages))
            Return False
        End If

        ' Otherwise, all is ready to rock and roll
        Return True

    End Function

    ''' <summary>
    ''' Returns the success of the dispatch call. On success the returned value becomes SalesOrderID
    ''' and the dirty flag is cleared.
    ''' </summary>
    Public Function Main_Save() As Boolean

        Dim screenFields As Fields = _cfg.Fields
        Dim ds As DAL.Silos.Movement_SaleStockDispatch.API = RENNONOR.DataLayer.Movement_SaleStockDispatch

        ' -- Attempt the Movement_SaleStockDispatch call
        Dim result As DAL.Framework.ProcResult = ds.Execute(screenFields.DispatchQty, Nothing, CBool(screenFields.IsSaleProcess), screenFields.Notes, screenFields.SalesOrderID, screenFields.SalesOrderLineID)
        If result.Success Then
            screenFields.SalesOrderID = result.ReturnValue
            Me.IsDirty = False
        Else
            ' Only non-validation failures are logged. Validation failures just show their
            ' message.
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
        End If

        ' -- Take a note of the validation status
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success

    End Function

#End Region


End Class

End Namespace
