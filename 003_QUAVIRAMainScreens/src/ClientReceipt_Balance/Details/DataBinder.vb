Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security

Namespace ClientReceipt_Balance.Details
''' <summary>
''' Loads one client's balance figures and the two unallocated grids into the controls held by the
''' configuration, and merges rows that failed to save in an earlier session back into those grids.
''' </summary>
Public Class DataBinder
#Region "Internals"
  Private ReadOnly _cfg As Configuration
  Public Property IsDirty As Boolean = False
#End Region

#Region "Constructors"
  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub
#End Region

#Region "Reload Form Data"
  Private Sub LoadScreenData()
    With _cfg.Fields
      'Get data for screen
      'Existing rows are populated here so that if there's an error in a load so nothing gets updated.
      'Most screen variables that populate controls go here but see RefreshControls() for more info.
      '***********************************************************************************************

      'ClientReceipt_Balance
      If .ClientID.HasValue Then
        ' The balance controls below read single values from this result, so it must hold exactly
        ' one row; anything else throws instead of showing a partial record.
        Dim res = RENNONOR.DataLayer.ClientReceipt_Balance.Get(.ClientID)
        If Not res.Success Then
          Throw New ScreenDataException(res, False, False)
        Else
          If Not res.IsSingleRow Then Throw New ScreenDataException(res, True, False)
          SCREENDATA.CacheItem = res
        End If
      Else
        ' With no client the cache is cleared; RefreshControls only reads it while ClientID has a
        ' value.
        SCREENDATA.CacheItem = Nothing
      End If

    End With
  End Sub
#End Region

#Region "Load / Refresh Screen Controls"
  Public Sub RefreshControls()
    With _cfg.Fields
      ' Events stay suppressed while values are set from code, so change handlers do not treat the
      ' load as user edits. Every normal exit must switch this back, including the abort exit
      ' below.
      WFSV.IsSuppressEvents = True
      Try

      'New screen defaults
      '*********************
      If Not _cfg.IsInitialised Then
        'Clear control data
        .ClientID = Nothing

        .ClientBalanceTextBox.Value = Nothing
        .ClientNameTextBox.Value = Nothing
        .UnallocatedInvoiceAmtTextBox.Value = Nothing
        .UnallocatedReceiptAmtTextBox.Value = Nothing
        .ClientReceiptTotalTextBox.Value = Nothing
        .SalesOrderTotalTextBox.Value = Nothing
        ' ClientID comes from the spawn parameters only on first load; later refreshes keep the
        ' client already on the screen.
        .ClientID = _cfg.SpawnParameters.ClientID
      End If

      'Load screen data 
      '*********************
      LoadScreenData()
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      'If a record was found populate screen from the cacheitem
      '***********************************************************

      'ClientReceipt_Balance
      If .ClientID.HasValue Then
        .ClientBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Decimal))(Silos.ClientReceipt_Balance.Fields.CLIENTBALANCE, True)
      End If
      If .ClientID.HasValue Then
        .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientReceipt_Balance.Fields.CLIENTNAME, True)
      End If
      If .ClientID.HasValue Then
        .UnallocatedInvoiceAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Decimal))(Silos.ClientReceipt_Balance.Fields.UNALLOCATEDINVOICEAMT, True)
      End If
      If .ClientID.HasValue Then
        .UnallocatedReceiptAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Decimal))(Silos.ClientReceipt_Balance.Fields.UNALLOCATEDRECEIPTAMT, True)
      End If

      Finally
      WFSV.IsSuppressEvents = False
      End Try
      ' Values just loaded are not user changes, so the screen starts clean.
      IsDirty = False
    End With
  End Sub
  Public Sub SetControlInitialValues()
  End Sub
  Public Sub Refresh_ClientReceipt_UnallocatedGrid()
    With _cfg.Fields
      If .ClientID.HasValue Then
        'Get new data
        '**************
        ClientReceipt_UnallocatedGrid_DATA.CacheItem = RENNONOR.DataLayer.ClientReceipt_Unallocated.Get(.ClientID)
        If Not ClientReceipt_UnallocatedGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientReceipt_UnallocatedGrid_DATA.CacheItem, False, False)
        ' Runtime permission is granted only after the data call has succeeded.
        .ClientReceipt_UnallocatedGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

        ' The virtual columns must be added before error rows are merged. ItemArray is copied by
        ' position, so error rows must have exactly this column layout, virtual columns included.
        ' Every loaded row starts valid, not deleted, unchanged and without error.
        Dim dataTable = ClientReceipt_UnallocatedGrid_DATA.CacheItem.Data

        'Add virtual columns and set default value
        '******************************************
        dataTable.Columns.Add(New DataColumn(Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        dataTable.Columns.Add(New DataColumn(Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dataTable.Columns.Add(New DataColumn(Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dataTable.Columns.Add(New DataColumn(Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dataTable.Columns.Add(New DataColumn(Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        'Handle errors imported from previous screen session
        '*****************************************************
        If .ClientReceipt_UnallocatedGrid.ErrorData IsNot Nothing Then
          Dim rowErrors As New List(Of String)
          For Each row As DataRow In .ClientReceipt_UnallocatedGrid.ErrorData.Rows
            ' A row with no ClientReceiptID was never saved, so it is inserted as a new row rather
            ' than matched.
            Dim PrimaryKey1 As Nullable(Of Integer) = row.Field(Of Nullable(Of Integer))(Fields.ClientReceipt_UnallocatedGrid_Columns.ClientReceiptID.ColumnName)

            If PrimaryKey1.HasValue Then
              'Find the grid row that matches the current error row
              Dim currentLoadedGridRow = From loadedRow As DataRow In dataTable.Rows
                            Where loadedRow.Field(Of Nullable(Of Integer))(Fields.ClientReceipt_UnallocatedGrid_Columns.ClientReceiptID.ColumnName) = PrimaryKey1
                            Select loadedRow

              'Flag the grid row with the error text
              If Not currentLoadedGridRow.Any Then
                Dim ErrorMessage As String = row.Field(Of String)(Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                rowErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.ClientReceipt_UnallocatedGrid_Columns.ClientReceiptID.ColumnName, PrimaryKey1, vbCrLf, If(ErrorMessage.Substring(ErrorMessage.IndexOf("*")) & vbCrLf, "")))
              Else
                ' The whole matched row is overwritten with the error row, so its edited values
                ' and error flag and text replace the freshly loaded values.
                dataTable.Rows(dataTable.Rows.IndexOf(currentLoadedGridRow(0))).ItemArray = row.ItemArray
              End If
            Else

              'Insert a new row
              'We always put new rows at the start (top) of the grid. We Add them last to first, so in effect we add to the top of the grid in succession.
              'Note: Since .NET 3.5 you can insert a new row without causing row_changed event to fire with the current methods
              '***************************************************************************************************************************************
              Dim newRow = dataTable.NewRow
              newRow.ItemArray = row.ItemArray
              ' Each row goes in at index 0, so error rows A, B, C end up at the top in the order
              ' C, B, A.
              dataTable.Rows.InsertAt(newRow, 0)
            End If
          Next
          ' All unmatched rows are reported together in one message after the loop, not one box
          ' per row.
          If rowErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowErrors.ToArray)), False)

          ' The error button stays available while at least one error row reached the grid. For
          ' example, 3 error rows with 1 unmatched gives ReadOnly; 3 error rows with all 3
          ' unmatched gives Invisible.
          If .ClientReceipt_UnallocatedGrid.ErrorData.Rows.Count > rowErrors.Count Then
            Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
          Else
            Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          End If
          'Set the grid dirty so that errors will be re-displayed if user closes the grid details screen then the main data entry screen.
          .ClientReceipt_UnallocatedGrid.IsDirty = True
        Else
          'There were no errors so hide the error column
          '***********************************************
          Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          ' With no imported errors the freshly loaded grid has nothing to save.
          .ClientReceipt_UnallocatedGrid.IsDirty = False
        End If

        'Bind the data source to the grid
        '**********************************
        .ClientReceipt_UnallocatedGrid.ErrorData = Nothing
        ' ErrorData was cleared just above, so a later refresh will not merge the same errors
        ' again.
        .ClientReceipt_UnallocatedGrid.RefreshGrid(dataTable, Nothing)

        .ClientReceipt_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
      Else
        ' With no client the grid is hidden rather than left showing another client's rows.
        .ClientReceipt_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
      End If
      ' The permission types set above take effect only when they are applied here.
      .ClientReceipt_UnallocatedGrid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  ''' <summary>
  ''' Same steps as the receipt grid, keyed on SalesOrderID.
  ''' </summary>
  Public Sub Refresh_SalesOrder_UnallocatedGrid()
    With _cfg.Fields
      If .ClientID.HasValue Then
        'Get new data
        '**************
        SalesOrder_UnallocatedGrid_DATA.CacheItem = RENNONOR.DataLayer.SalesOrder_Unallocated.Get(.ClientID)
        If Not SalesOrder_UnallocatedGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrder_UnallocatedGrid_DATA.CacheItem, False, False)
        .SalesOrder_UnallocatedGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full

        Dim dataTable = SalesOrder_UnallocatedGrid_DATA.CacheItem.Data

        'Add virtual columns and set default value
        '******************************************
        dataTable.Columns.Add(New DataColumn(Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        dataTable.Columns.Add(New DataColumn(Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dataTable.Columns.Add(New DataColumn(Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dataTable.Columns.Add(New DataColumn(Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dataTable.Columns.Add(New DataColumn(Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        'Handle errors imported from previous screen session
        '*****************************************************
        If .SalesOrder_UnallocatedGrid.ErrorData IsNot Nothing Then
          Dim rowErrors As New List(Of String)
          For Each row As DataRow In .SalesOrder_UnallocatedGrid.ErrorData.Rows
            ' A row with no SalesOrderID was never saved and is inserted at the top.
            Dim PrimaryKey1 As Nullable(Of Integer) = row.Field(Of Nullable(Of Integer))(Fields.SalesOrder_UnallocatedGrid_Columns.SalesOrderID.ColumnName)

            If PrimaryKey1.HasValue Then
              'Find the grid row that matches the current error row
              Dim currentLoadedGridRow = From loadedRow As DataRow In dataTable.Rows
                            Where loadedRow.Field(Of Nullable(Of Integer))(Fields.SalesOrder_UnallocatedGrid_Columns.SalesOrderID.ColumnName) = PrimaryKey1
                            Select loadedRow

              'Flag the grid row with the error text
              If Not currentLoadedGridRow.Any Then
                Dim ErrorMessage As String = row.Field(Of String)(Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                rowErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.SalesOrder_UnallocatedGrid_Columns.SalesOrderID.ColumnName, PrimaryKey1, vbCrLf, If(ErrorMessage.Substring(ErrorMessage.IndexOf("*")) & vbCrLf, "")))
              Else
                ' The matched row is overwritten by position with the error row's values.
                dataTable.Rows(dataTable.Rows.IndexOf(currentLoadedGridRow(0))).ItemArray = row.ItemArray
              End If
            Else

              'Insert a new row
              'We always put new rows at the start (top) of the grid. We Add them last to first, so in effect we add to the top of the grid in succession.
              'Note: Since .NET 3.5 you can insert a new row without causing row_changed event to fire with the current methods
              '***************************************************************************************************************************************
              Dim newRow = dataTable.NewRow
              newRow.ItemArray = row.ItemArray
              dataTable.Rows.InsertAt(newRow, 0)
            End If
          Next
          If rowErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowErrors.ToArray)), False)

          ' ReadOnly when at least one error row reached the grid; Invisible when every error row
          ' was unmatched.
          If .SalesOrder_UnallocatedGrid.ErrorData.Rows.Count > rowErrors.Count Then
            Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
          Else
            Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          End If
          'Set the grid dirty so that errors will be re-displayed if user closes the grid details screen then the main data entry screen.
          .SalesOrder_UnallocatedGrid.IsDirty = True
        Else
          'There were no errors so hide the error column
          '***********************************************
          Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          .SalesOrder_UnallocatedGrid.IsDirty = False
        End If

        'Bind the data source to the grid
        '**********************************
        .SalesOrder_UnallocatedGrid.ErrorData = Nothing
        .SalesOrder_UnallocatedGrid.RefreshGrid(dataTable, Nothing)

        .SalesOrder_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
      Else
        .SalesOrder_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Invisible
      End If
      ' The permission types set above take effect only when they are applied here.
      .SalesOrder_UnallocatedGrid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
#End Region

#Region "Screen Data"
#Region "Screen Sub Title"
  Public Function GetScreenSubTitle() As String
    ' The subtitle is the client name, so it is empty until a client record has been loaded.
    Return CType(_cfg.Fields.ClientNameTextBox.Value, String)
  End Function
#End Region
#End Region

#Region "ORM Notes"
#End Region

#Region "Pre Save Functionality"
  ''' <summary>
  ''' Returns True only when no required-field messages were collected. Any messages are shown
  ''' together in one box before it returns.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields

      'Make sure required fields are filled in
      '*****************************************
      Dim message As New List(Of String)

      If message.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, message), False)
      Return message.Count = 0
    End With
  End Function
#End Region
End Class
End Namespace
