Imports CloudStreet.DataControls

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Extentions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace ClientStatement.Details

    ''' <summary>
    ''' Backs the client statement details screen. It loads one statement record into the screen
    ''' fields, fills the receipt and sales order grids with any carried error rows merged in, saves
    ''' location and notes, deletes the statement and builds the statement report.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Details.Configuration
        ''' <summary>Indicates whether the underlying data has changed to due to user input or other.</summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' The configuration supplies the screen fields, the spawn parameters and the screen state
        ''' flags that every method here reads through.
        ''' </summary>
        Public Sub New(configuration As Details.Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub


        ''' <summary>
        ''' With a ClientStatementID the record is fetched and must come back as exactly one row.
        ''' Without one the cache item is set to Nothing, so every later read of
        ''' SCREENDATA.CacheItem has to be guarded by a ClientStatementID check.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                'If an ClientStatementID is provided we need to retrieve the data

                If .ClientStatementID.HasValue Then

                    '***********************************************************************
                    ' GET AVAILABLE SCREEN DATA
                    '***********************************************************************

                    Dim CacheItem_ClientStatement = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.Get(ClientStatementID:=.ClientStatementID)
                    ' Success is checked first so the row count is only judged on a result that
                    ' actually loaded.
                    If Not CacheItem_ClientStatement.Success Then Throw New ScreenDataException(CacheItem:=CacheItem_ClientStatement)
                    If Not CacheItem_ClientStatement.IsSingleRow Then Throw New ScreenDataException(CacheItem_ClientStatement, True)

                    ' All field values below are read from this stored cache item, not from the
                    ' local variable.
                    SCREENDATA.CacheItem = CacheItem_ClientStatement

                Else

                    '***********************************************************************
                    ' SET SCREEN DATA TO NOTHING
                    '***********************************************************************

                    SCREENDATA.CacheItem = Nothing

                End If

            End With
        End Sub

        ''' <summary>
        ''' On the first run the fields are cleared and the ID is taken from the spawn parameters.
        ''' Later runs keep the current ID, so after a save has set it from the returned value the
        ''' refresh reloads that same record.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields

                'Suppress events while we update the fields
                WFSV.IsSuppressEvents = True
                Try

                '***********************************************************************
                ' SET DEFAULT CONTROL VALUES (FIRST RUN ONLY)
                '***********************************************************************

                If Not _cfg.IsInitialised Then

                    ' The reset happens before the spawn ID is assigned below, so clearing
                    ' ClientStatementID here does not lose it.
                    .ClientID = Nothing
                    .ClientStatementID = Nothing
                    .HasStatementContact = False
                    .SubtitleText = Nothing
                    .Age30DaysTextBox.Value = Nothing
                    .Age60DaysTextBox.Value = Nothing
                    .Age90DaysTextBox.Value = Nothing
                    .AgeCurrentTextBox.Value = Nothing
                    .AgeOlderDaysTextBox.Value = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .IsSentCheckBox.IsChecked = False
                    .LocationIDComboBox.SelectedValue = Nothing
                    .NotesTextBox.Value = Nothing
                    .ReceiptTotalTextBox.Value = Nothing
                    .SaleTotalTextBox.Value = Nothing
                    .SentDateTimeTextBox.Value = Nothing
                    .StatementBalanceTextBox.Value = Nothing
                    .StatementDateTextBox.Value = Nothing
                    .StatementNoTextTextBox.Value = Nothing

                    ' This is the only place the spawn parameter enters the screen. After this the
                    ' ID changes only through Main_Save.
                    .ClientStatementID = _cfg.SpawnParameters.ClientStatementID

                End If

                '***********************************************************************
                ' LOAD SCREEN DATA
                '***********************************************************************
                LoadScreenData()

                '***********************************************************************
                ' UPDATE UI CONTROLS
                '***********************************************************************

                'If we are aborted then exit the function before we alter any values
                If _cfg.IsAbortAndClose Then
                    ' Events must be re-enabled on this early exit, otherwise they stay suppressed
                    ' once the screen closes.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If


                'ClientID
                If .ClientStatementID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.CLIENTID, True)

                'HasStatementContact
                If .ClientStatementID IsNot Nothing Then .HasStatementContact = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.HASSTATEMENTCONTACT, True)
                ' Only on the first run with no record is the flag forced to False. On later runs
                ' without an ID the previous value is kept.
                If .ClientStatementID Is Nothing AndAlso Not _cfg.IsInitialised Then .HasStatementContact = False

                'Controls
                If .ClientStatementID IsNot Nothing Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.SUBTITLETEXT, True)


                'Age30DaysTextBox
                If .ClientStatementID IsNot Nothing Then .Age30DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.AGE30DAYS, True)

                'Age60DaysTextBox
                If .ClientStatementID IsNot Nothing Then .Age60DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.AGE60DAYS, True)

                'Age90DaysTextBox
                If .ClientStatementID IsNot Nothing Then .Age90DaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.AGE90DAYS, True)

                'AgeCurrentTextBox
                If .ClientStatementID IsNot Nothing Then .AgeCurrentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.AGECURRENT, True)

                'AgeOlderDaysTextBox
                If .ClientStatementID IsNot Nothing Then .AgeOlderDaysTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.AGEOLDERDAYS, True)

                'ClientNameTextBox
                If .ClientStatementID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.CLIENTNAME, True)

                'IsSentCheckBox
                If .ClientStatementID IsNot Nothing Then .IsSentCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.ISSENT, True)
                ' Same first-run-only default as HasStatementContact, so a later refresh with no
                ' ID leaves the checkbox untouched.
                If .ClientStatementID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsSentCheckBox.IsChecked = False

                'LocationIDComboBox
                SCREENDATA.LocationIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(IsActive:=(.ClientStatementID IsNot Nothing))
                ' The location list is requested with uiShowAll only when no statement is loaded.
                ' A failed list load aborts the refresh like a failed record load.
                If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(CacheItem:=SCREENDATA.LocationIDComboBox_CACHEITEM)
                ' The list is bound before the stored LocationID is selected, so the selection has
                ' items to match against.
                .LocationIDComboBox.Initialize(data:=SCREENDATA.LocationIDComboBox_CACHEITEM.Data, valueMember:=Location_SimpleList.Fields.LOCATIONID, displayMember:=Location_SimpleList.Fields.LOCATIONNAME)
                ' If the stored LocationID is not in the returned list, the combo cannot show it
                ' as selected.
                If .ClientStatementID IsNot Nothing Then .LocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.LOCATIONID, True)

                'NotesTextBox
                If .ClientStatementID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.NOTES, True)

                'ReceiptTotalTextBox
                If .ClientStatementID IsNot Nothing Then .ReceiptTotalTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.RECEIPTTOTAL, True)

                'SaleTotalTextBox
                If .ClientStatementID IsNot Nothing Then .SaleTotalTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.SALETOTAL, True)

                'SentDateTimeTextBox
                If .ClientStatementID IsNot Nothing Then .SentDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.SENTDATETIME, True)

                'StatementBalanceTextBox
                If .ClientStatementID IsNot Nothing Then .StatementBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.STATEMENTBALANCE, True)

                'StatementDateTextBox
                If .ClientStatementID IsNot Nothing Then .StatementDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.STATEMENTDATE, True)

                'StatementNoTextTextBox
                If .ClientStatementID IsNot Nothing Then .StatementNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ClientStatement.Fields.STATEMENTNOTEXT, True)

                Finally
                'Enable events after we have updated the fields
                WFSV.IsSuppressEvents = False
                End Try

                '***********************************************************************
                ' END UPDATE UI CONTROL
                '***********************************************************************
                Me.IsDirty = False

            End With
        End Sub
        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Fetches the receipts for the current statement and adds the internal tracking columns.
        ''' It then merges in any error rows kept from a failed save. ErrorData is cleared
        ''' afterwards, so the error rows are merged only once.
        ''' </summary>
        Public Sub Refresh_ClientStatementReceiptGrid()

            'Populate grids
            With _cfg.Fields
                If .ClientStatementID IsNot Nothing Then

                    '***********************************************************************
                    ' GET LATEST GRID DATA
                    '***********************************************************************
                    ClientStatementReceiptGrid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.Get(ClientStatementID:=.ClientStatementID)
                    If Not ClientStatementReceiptGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(CacheItem:=ClientStatementReceiptGrid_DATA.CacheItem)

                    '***********************************************************************
                    ' UPDATE UI CONTROL
                    '***********************************************************************

                    'Allow the grid to be loaded with data
                    .ClientStatementReceiptGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

                    'Get the DT that we will bind the grid to
                    Dim dtTemp = ClientStatementReceiptGrid_DATA.CacheItem.Data

                    'Add additional hidden or calculated columns (Add calculations in RowsPopulating)

                    'Add any additional columns required for internal wf grid processes
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementReceiptGrid_Columns.COLUMN_ISVALID.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = True})
                    ' These defaults mark every fetched row as valid, not deleted, unchanged and
                    ' error free. Only merged error rows carry other values.
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementReceiptGrid_Columns.COLUMN_ISDELETED.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementReceiptGrid_Columns.COLUMN_HASCHANGED.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORFLAG.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORTEXT.ColumnName, dataType:=GetType(String)) With {.DefaultValue = ""})

                    'If we have error data then set some columns
                    If .ClientStatementReceiptGrid.ErrorData IsNot Nothing Then

                        'Define the collection that will be used for any rows that could not be displayed to the user
                        Dim rowsNoLongerFound As New List(Of String)

                        'Iterate through each row in the error grid (Source grid)
                        For Each r As DataRow In .ClientStatementReceiptGrid.ErrorData.Rows

                            ' A receipt row with no ClientReceiptID was never saved, so it has no
                            ' fetched row to replace and is added as a new row instead.
                            Dim SOURCE_ClientReceiptID = r.Field(Of Integer?)(Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID.ColumnName)
                            'Iterate through each row in the target grid
                            If SOURCE_ClientReceiptID IsNot Nothing Then

                                'Find the row to update in the target grid
                                Dim TARGET_Rows = dtTemp.Rows.Cast(Of Object).Select(Function(row) CType(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID.ColumnName) = SOURCE_ClientReceiptID).Select(Function(row) CType(row, DataRow))
                                ' No fetched row matches, for example after another user removed
                                ' it. The error is listed for the user instead of shown on the
                                ' grid.
                                If Not TARGET_Rows.Any Then
                                    'Define a message saying that a row was not located (This could happen if the grid was refreshed by the user and the row is no longer found)
                                    Dim SOURCE_Msg = r.Field(Of String)(Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the part of the error text from its first "*" onward is
                                    ' listed, so the stored error text has to contain a "*".
                                    rowsNoLongerFound.Add($"{Fields.ClientStatementReceiptGrid_Columns.ClientReceiptID.ColumnName}: {SOURCE_ClientReceiptID}{vbNewLine}{SOURCE_Msg.Substring(SOURCE_Msg.IndexOf("*")) & vbNewLine}")
                                Else
                                    'Update the columns for the target row from the source
                                    Dim TARGET_Row = TARGET_Rows(0)
                                    ' The whole ItemArray is copied by position, so ErrorData must
                                    ' have the same column order as dtTemp, including the five
                                    ' columns added above. Only the first matching row is
                                    ' replaced.
                                    dtTemp.Rows(dtTemp.Rows.IndexOf(TARGET_Row)).ItemArray = r.ItemArray
                                End If
                            Else

                                'Add a new row to the target table from the source row (row item array set outide the rows else loop)
                                Dim newRow = dtTemp.NewRow()
                                ' Same positional copy as for matched rows, so the column layouts
                                ' must agree.
                                newRow.ItemArray = r.ItemArray
                                ' Each new row goes to the top, so unsaved rows end up above the
                                ' fetched rows in reverse order. Error rows A then B show as B, A.
                                dtTemp.Rows.InsertAt(row:=newRow, pos:=0)

                            End If
                        Next

                        'Some source rows could not locate a target row due to it no longer existing. We show
                        'a warning message to provide feedback to the user.
                        If rowsNoLongerFound.Count > 0 Then
                            ' One message covers every unmatched row rather than one message per
                            ' row.
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, rowsNoLongerFound.ToArray)}")
                        End If

                        'Show the error button if we have error text to display
                        If .ClientStatementReceiptGrid.ErrorData.Rows.Count > rowsNoLongerFound.Count Then
                            ' The error button is shown when at least one error row made it onto
                            ' the grid. With 3 error rows and 2 unmatched it shows; with 3 and 3
                            ' it stays hidden.
                            Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                        Else
                            Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' The merged error rows are unsaved edits, so the grid is flagged dirty
                        ' even though its data was just reloaded.
                        .ClientStatementReceiptGrid.IsDirty = True


                    Else
                        ' Without error data the button stays hidden and the freshly loaded grid
                        ' counts as clean.
                        Fields.ClientStatementReceiptGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .ClientStatementReceiptGrid.IsDirty = False
                    End If
                    'Clear the error data table
                    .ClientStatementReceiptGrid.ErrorData = Nothing


                    ' The grid is bound to the merged table after ErrorData is cleared, so a later
                    ' refresh starts from the database alone.
                    .ClientStatementReceiptGrid.RefreshGrid(data_MAIN:=dtTemp)

                    'Set the permissiontype
                    .ClientStatementReceiptGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit

                Else

                    ' Without a statement no grid data is fetched and the grid is hidden.
                    .ClientStatementReceiptGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                End If

                'Set the permissiontype
                .ClientStatementReceiptGrid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Works the same way as the receipt grid, but matches error rows on SalesOrderID. The same
        ''' column order and "*" rules apply to ErrorData here.
        ''' </summary>
        Public Sub Refresh_ClientStatementSalesOrderGrid()

            'Populate grids
            With _cfg.Fields
                If .ClientStatementID IsNot Nothing Then

                    '***********************************************************************
                    ' GET LATEST GRID DATA
                    '***********************************************************************
                    ClientStatementSalesOrderGrid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.Get(ClientStatementID:=.ClientStatementID)
                    If Not ClientStatementSalesOrderGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(CacheItem:=ClientStatementSalesOrderGrid_DATA.CacheItem)

                    '***********************************************************************
                    ' UPDATE UI CONTROL
                    '***********************************************************************

                    'Allow the grid to be loaded with data
                    .ClientStatementSalesOrderGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

                    'Get the DT that we will bind the grid to
                    Dim dtTemp = ClientStatementSalesOrderGrid_DATA.CacheItem.Data

                    'Add additional hidden or calculated columns (Add calculations in RowsPopulating)

                    'Add any additional columns required for internal wf grid processes
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ISVALID.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = True})
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ISDELETED.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_HASCHANGED.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORFLAG.ColumnName, dataType:=GetType(Boolean)) With {.DefaultValue = False})
                    dtTemp.Columns.Add(New DataColumn(columnName:=Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName, dataType:=GetType(String)) With {.DefaultValue = ""})

                    'If we have error data then set some columns
                    If .ClientStatementSalesOrderGrid.ErrorData IsNot Nothing Then

                        'Define the collection that will be used for any rows that could not be displayed to the user
                        Dim rowsNoLongerFound As New List(Of String)

                        'Iterate through each row in the error grid (Source grid)
                        For Each r As DataRow In .ClientStatementSalesOrderGrid.ErrorData.Rows

                            Dim SOURCE_SalesOrderID = r.Field(Of Integer?)(Fields.ClientStatementSalesOrderGrid_Columns.SalesOrderID.ColumnName)
                            'Iterate through each row in the target grid
                            If SOURCE_SalesOrderID IsNot Nothing Then

                                'Find the row to update in the target grid
                                Dim TARGET_Rows = dtTemp.Rows.Cast(Of Object).Select(Function(row) CType(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.ClientStatementSalesOrderGrid_Columns.SalesOrderID.ColumnName) = SOURCE_SalesOrderID).Select(Function(row) CType(row, DataRow))
                                If Not TARGET_Rows.Any Then
                                    'Define a message saying that a row was not located (This could happen if the grid was refreshed by the user and the row is no longer found)
                                    Dim SOURCE_Msg = r.Field(Of String)(Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the text from the first "*" onward is listed, so the
                                    ' error text has to contain a "*".
                                    rowsNoLongerFound.Add($"{Fields.ClientStatementSalesOrderGrid_Columns.SalesOrderID.ColumnName}: {SOURCE_SalesOrderID}{vbNewLine}{SOURCE_Msg.Substring(SOURCE_Msg.IndexOf("*")) & vbNewLine}")
                                Else
                                    'Update the columns for the target row from the source
                                    Dim TARGET_Row = TARGET_Rows(0)
                                    ' This is a positional ItemArray copy, so the ErrorData and
                                    ' dtTemp column order must match.
                                    dtTemp.Rows(dtTemp.Rows.IndexOf(TARGET_Row)).ItemArray = r.ItemArray
                                End If
                            Else

                                'Add a new row to the target table from the source row (row item array set outide the rows else loop)
                                Dim newRow = dtTemp.NewRow()
                                newRow.ItemArray = r.ItemArray
                                ' New rows are inserted at the top in reverse processing order.
                                dtTemp.Rows.InsertAt(row:=newRow, pos:=0)

                            End If
                        Next

                        'Some source rows could not locate a target row due to it no longer existing. We show
                        'a warning message to provide feedback to the user.
                        If rowsNoLongerFound.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, rowsNoLongerFound.ToArray)}")
                        End If

                        'Show the error button if we have error text to display
                        If .ClientStatementSalesOrderGrid.ErrorData.Rows.Count > rowsNoLongerFound.Count Then
                            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                        Else
                            Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        .ClientStatementSalesOrderGrid.IsDirty = True


                    Else
                        Fields.ClientStatementSalesOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .ClientStatementSalesOrderGrid.IsDirty = False
                    End If
                    'Clear the error data table
                    .ClientStatementSalesOrderGrid.ErrorData = Nothing


                    .ClientStatementSalesOrderGrid.RefreshGrid(data_MAIN:=dtTemp)

                    'Set the permissiontype
                    .ClientStatementSalesOrderGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit

                Else

                    .ClientStatementSalesOrderGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden

                End If

                'Set the permissiontype
                .ClientStatementSalesOrderGrid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        ''' <summary>
        ''' Returns Nothing until a statement is loaded, because SubtitleText is cleared on the
        ''' first run and only filled when an ID exists.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            With _cfg.Fields

                Return .SubtitleText

            End With

        End Function

        Public Sub ClientStatementReportTab_BindReport()
            With _cfg.Fields
                Try
                    ' The report is built for the current ClientStatementID.
                    .ClientStatementReport_TabReport = New QUAVIRA.Common.Reports.ClientStatement.Custom.Report(ClientStatementID:=.ClientStatementID)
                Catch ex As QUAVIRA.Common.Structures.CacheItemException
                    ' On a CacheItemException the report is cleared and the user is told why.
                    ' Other exceptions are not caught here.
                    .ClientStatementReport_TabReport = Nothing
                    MessageBoxHelper.ShowOK(userMessage:=ex.UserErrorMessage)
                End Try
            End With
        End Sub

        Public Function Main_PreSave() As Boolean
            With _cfg.Fields

                'Define a list
                Dim errors = New List(Of String)

                If errors.Count > 0 Then MessageBoxHelper.ShowOK(userMessage:=String.Join(vbNewLine, errors), isError:=False)

                'Return the success status
                Return (errors.Count = 0)

            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields

                Dim result As ProcResult = Nothing

                'Save existing record
                result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.Save(ClientStatementID:=.ClientStatementID, LocationID:=.LocationIDComboBox.SelectedValue, Notes:=.NotesTextBox.Value)

                'Update the state depending on the success of the save action
                If result.Success Then
                    ' The returned value becomes the screen's ID, which the next refresh uses to
                    ' reload.
                    .ClientStatementID = result.ReturnValue
                    ' The screen is marked clean only on success, so a failed save leaves the
                    ' edits flagged as unsaved.
                    Me.IsDirty = False
                Else
                    ' Validation failures are only shown to the user. Other failures are also
                    ' logged.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(procResult:=result)
                    MessageBoxHelper.ShowOK(userMessage:=result.UserErrorMessage())
                End If

                'Save any returned row version columns (returns nothing if no row version columns returned)
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                'Return the success status
                Return result.Success

            End With
        End Function

        ''' <summary>
        ''' Deletes the current statement and returns whether it worked. The fields and IsDirty are
        ''' left unchanged either way. On failure the error is shown, and logged when it is not a
        ''' validation failure.
        ''' </summary>
        Public Function Delete() As Boolean
            With _cfg.Fields

                'Get Delete ProcResult
                Dim result As ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.Delete(ClientStatementID:=.ClientStatementID)

                'Plain Option
                If result.Success Then

                    Return True

                Else

                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(procResult:=result)
                    MessageBoxHelper.ShowOK(userMessage:=result.UserErrorMessage())

                End If
                Return False

            End With
        End Function

    End Class

End Namespace
