' Moves data between the Generate Sales Order fields and the data layer. RefreshControls fills the
' client, salesperson, dispatch location and sale location controls. When SalesOrderID is set, it
' reads each value from SCREENDATA.CacheItem; otherwise it derives defaults from the spawn
' parameters, the current user, the client's agency flags and the salesperson's current location.
' These steps run in dependency order with WFSV events suppressed, and the client and sale
' location handlers are called directly instead. Main_Save passes the chosen values to
' SalesOrder_AddFromClientPrice and keeps the returned ID, which switches later refreshes to the
' cached path.
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Types

Namespace SalesOrder_Generate.Editor
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after every refresh and every successful save; Configuration.Refresh reloads the
    ''' controls when it is set.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    Private Sub LoadScreenData()
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        ' Suppressed for the whole load so that setting values does not fire change handlers; the
        ' Finally restores it even when a lookup throws.
        WFSV.IsSuppressEvents = True
        Try
        ' On the first load every field is cleared, so SalesOrderID is Nothing and the defaulting
        ' branches below apply; the two agency flags start as False, not Nothing.
        If Not _cfg.IsInitialised Then
          .SalesOrderID = Nothing
          .ClientID = Nothing
          .SaleByUIDComboBox.SelectedValue = Nothing
          .IsNotWWAgency = False
          .IsWWAgency = False
          .DispatchLocationIDComboBox.SelectedValue = Nothing
          .SaleLocationIDComboBox.SelectedValue = Nothing
        End If
        LoadScreenData()
        ' Leaves early when the screen is aborting; the Finally would also clear the flag.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        'SCREEN DATA SELECT AND INIT'
        If .SalesOrderID IsNot Nothing Then
          .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.CLIENTID, True)
        End If

        If .SalesOrderID Is Nothing Then
          If Not _cfg.IsInitialised Then
            ' The client default comes only from the spawn parameters and only on the first load;
            ' later refreshes keep the chosen client.
            .ClientID = _cfg.SpawnParameters.ClientID
          End If
        End If

        If .SalesOrderID Is Nothing AndAlso .ClientID IsNot Nothing Then
          ' Events are suppressed, so the client change handler is called here by hand to apply
          ' its effects, and any message it returns is shown.
          _cfg.CustomMethodResult = _cfg.CustomMethods.ClientIDSelector_TextChanged(.ClientIDSelector, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If

        ClientIDSelector_SetDisplayValue()
        ' The second argument is True while no order exists yet. A failed fetch throws, and
        ' Configuration.Refresh then aborts the screen.
        SCREENDATA.SaleByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, .SalesOrderID Is Nothing)
        If Not SCREENDATA.SaleByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SaleByUIDComboBox_CACHEITEM, False, False)
        .SaleByUIDComboBox.Initialize(SCREENDATA.SaleByUIDComboBox_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUserID, DBUser_SimpleList.Fields.DisplayName)
        If .SalesOrderID IsNot Nothing Then
          .SaleByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.SaleByUID, True)
        End If

        If .SalesOrderID Is Nothing Then
          If Not _cfg.IsInitialised Then
            ' Defaults the salesperson to the logged-in user, on the first load only.
            .SaleByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
          End If
        End If
        If .SalesOrderID IsNot Nothing Then
          .IsNotWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.IsNotWWAgency, True)
        End If

        If .SalesOrderID Is Nothing Then
          If .ClientID IsNot Nothing Then
            ' Each agency flag comes from its own Client_Search call for the same client ID.
            .IsNotWWAgency = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing).GetSingleValue(Of Boolean)(Client_Search.Fields.IsNotWWAgency, True)
          End If
        End If
        If .SalesOrderID IsNot Nothing Then
          .IsWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.IsWWAgency, True)
        End If

        If .SalesOrderID Is Nothing Then
          If .ClientID IsNot Nothing Then
            .IsWWAgency = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing).GetSingleValue(Of Boolean)(Client_Search.Fields.IsWWAgency, True)
          End If
        End If

        .DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Locked
        SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(.SalesOrderID Is Nothing, False, True, True, False, True, False, False)
        If Not SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM, False, False)
        .DispatchLocationIDComboBox.Initialize(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LocationID, Location_SimpleList.Fields.LocationName)
        If .SalesOrderID IsNot Nothing Then
          .DispatchLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.DispatchLocationID, True)
        End If

        If .SalesOrderID Is Nothing Then
          If .SaleByUIDComboBox.SelectedValue IsNot Nothing Then
            ' The dispatch location defaults to the selected salesperson's CurrentLocationID, so
            ' the salesperson step above must run first.
            .DispatchLocationIDComboBox.SelectedValue = RENNONOR.DataLayer.DBUser.Get(.SaleByUIDComboBox.SelectedValue, False).GetSingleValue(Of Integer?)(Silos.DBUser.Fields.CurrentLocationID, True)
          End If
        End If

        ' The sale location list is filtered by both agency flags, so it loads only when both have
        ' values; otherwise the combo is hidden. Example: for a client with IsNotWWAgency True and
        ' IsWWAgency False, those two values become the fourth and fifth arguments of
        ' Location_SimpleList.Get.
        If .IsNotWWAgency IsNot Nothing And .IsWWAgency IsNot Nothing Then
          .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Locked
          SCREENDATA.SaleLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(.SalesOrderID Is Nothing, False, True, .IsNotWWAgency.Value, .IsWWAgency.Value, False, True, False)
          If Not SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SaleLocationIDComboBox_CACHEITEM, False, False)
          .SaleLocationIDComboBox.Initialize(SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LocationID, Location_SimpleList.Fields.LocationName)
        Else
          .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
        End If
        If .SalesOrderID IsNot Nothing Then
          .SaleLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.SaleLocationID, True)
        End If

        If .SalesOrderID Is Nothing Then
          If .SaleByUIDComboBox.SelectedValue IsNot Nothing Then
            ' The sale location also defaults to the salesperson's CurrentLocationID, through a
            ' second DBUser lookup for the same user.
            .SaleLocationIDComboBox.SelectedValue = RENNONOR.DataLayer.DBUser.Get(.SaleByUIDComboBox.SelectedValue, False).GetSingleValue(Of Integer?)(Silos.DBUser.Fields.CurrentLocationID, True)
          End If
        End If

        If .SalesOrderID Is Nothing Then
          If .SaleLocationIDComboBox.SelectedValue IsNot Nothing Then
            ' Calls the sale location handler by hand, as with the client above, once a default
            ' location is set.
            _cfg.CustomMethodResult = _cfg.CustomMethods.SaleLocationIDComboBox_SelectedValueChanged(.SaleLocationIDComboBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
          End If
        End If
        'SCREEN DATA SELECT AND INIT END'

        Finally
        WFSV.IsSuppressEvents = False
        End Try
        ' Marks the freshly loaded values as unchanged.
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Shows the client's name for the current ClientID, taken from the first Client_Search row. An
    ''' empty result or no client clears it, and a failed search throws ScreenDataException.
    ''' </summary>
    Public Sub ClientIDSelector_SetDisplayValue()
      With _cfg.Fields
        If .ClientID IsNot Nothing Then
          Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim clientData As DataTable = searchResult.Data
          If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(clientData) Then
            .ClientIDSelector.Value = clientData.Rows(0).Field(Of String)(Client_Search.Fields.ClientName).ToString
          Else
            .ClientIDSelector.Value = Nothing
          End If
        Else
          .ClientIDSelector.Value = Nothing
        End If
      End With
    End Sub

    ''' <summary>
    ''' Shows any collected messages joined by line breaks and returns True only when none were
    ''' collected.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim msgList As New List(Of String)
        If msgList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, msgList), False)
        End If
        Main_PreSave = msgList.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        Dim result As ProcResult
        'PARAMS'
        result = RENNONOR.DataLayer.SalesOrder_AddFromClientPrice.Execute(.ClientID, Nothing, .DispatchLocationIDComboBox.SelectedValue, .SaleByUIDComboBox.SelectedValue, .SaleLocationIDComboBox.SelectedValue, .SalesOrderID)
        If result.Success Then
          ' The new order's ID comes back as the return value; keeping it makes the next refresh
          ' read values from SCREENDATA.CacheItem instead of defaulting.
          .SalesOrderID = result.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged, but every failure is shown to the user.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If
        'PARAMS-END'

        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        ' Returns whether the procedure succeeded; the row-version validation flag was copied to
        ' the configuration whether or not it did.
        Main_Save = result.Success
      End With
    End Function

  End Class
End Namespace
