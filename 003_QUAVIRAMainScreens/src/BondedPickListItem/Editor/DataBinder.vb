' Moves one bonded pick list item between the data layer and the editor fields. RefreshControls
' resets the fields on first load, has LoadScreenData fetch the row into SCREENDATA.CacheItem, and
' copies its columns into the hidden ids and the text boxes. ToProductIDSelector_SetDisplayValue
' turns the target product id into its full name. Main_PreSave checks minimum values before
' Main_Save sends every field to BondedPickListItem.Save. IsDirty is cleared after each full load
' and each successful save, and Configuration.Refresh reads it to decide whether to reload.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace BondedPickListItem.Editor
    Public Class DataBinder

        ''' <summary>
        ''' The owning Configuration, which supplies Fields, SpawnParameters and the abort flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            _IsDirty = False
        End Sub

        Private Sub LoadScreenData()
            With _cfg.Fields
                Dim result As CacheItem
                ' With no id the editor holds a new item and the cache is emptied. A failed read
                ' and a result that is not exactly one row throw ScreenDataException with
                ' different flags.
                If .BondedPickListItemID.HasValue Then
                    result = RENNONOR.DataLayer.BondedPickListItem.Get(.BondedPickListItemID)
                    If Not result.Success Then Throw New ScreenDataException(result, False, False)
                    If Not result.IsSingleRow Then Throw New ScreenDataException(result, True, False)
                    SCREENDATA.CacheItem = result
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed while controls are written; the Finally below turns them
                ' back on even when loading throws.
                WFSV.IsSuppressEvents = True
                Try

                ' On first load every hidden value and text box is cleared before the id is taken
                ' from SpawnParameters. On later refreshes the current id is kept, for example the
                ' one Main_Save stored.
                If Not _cfg.IsInitialised Then

                    .ActualItemQty = Nothing
                    .BondedPickListID = Nothing
                    .BondedPickListItemID = Nothing
                    .FromStockLocationID = Nothing
                    .IsConfirmed = False
                    .ProductID = Nothing
                    .ProductTypeID = Nothing
                    .PurchaseOrderLineID = Nothing
                    .SalesOrderLineID = Nothing
                    .ToStockLocationID = Nothing

                    .BottlingCostExcVATTextBox.Value = Nothing
                    .FromRotationNoTextBox.Value = Nothing
                    .MiscCostExcVATTextBox.Value = Nothing
                    .NotesTextBox.Value = Nothing
                    .ProductFullNameTextBox.Value = Nothing
                    .PurchaseOrderLineNoTextTextBox.Value = Nothing
                    .ToItemQtyTextBox.Value = Nothing
                    .ToRotationNoTextBox.Value = Nothing
                    .ToProductID = Nothing

                    .BondedPickListItemID = _cfg.SpawnParameters.BondedPickListItemID
                End If

                ' A ScreenDataException thrown here passes up to the catch blocks in
                ' Configuration.Refresh.
                LoadScreenData()

                ' An early exit leaves the controls as they are and skips clearing IsDirty.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Always check that the id exists before reading the cached row
                If (.BondedPickListItemID) IsNot Nothing Then .ActualItemQty = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.ACTUALITEMQTY, True)
                ' Every column is read only when an id exists; for a new item the values from the
                ' first-load reset remain.
                If (.BondedPickListItemID) IsNot Nothing Then .BondedPickListID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.BONDEDPICKLISTID, True)
                If (.BondedPickListItemID) IsNot Nothing Then .FromStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.FROMSTOCKLOCATIONID, True)
                If (.BondedPickListItemID) IsNot Nothing Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.ISCONFIRMED, True)
                ' A new item on first load starts unconfirmed.
                If (.BondedPickListItemID) Is Nothing AndAlso Not _cfg.IsInitialised Then .IsConfirmed = False
                If (.BondedPickListItemID) IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.PRODUCTID, True)
                If (.BondedPickListItemID) IsNot Nothing Then .ProductTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.PRODUCTTYPEID, True)
                If (.BondedPickListItemID) IsNot Nothing Then .PurchaseOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.PURCHASEORDERLINEID, True)
                If (.BondedPickListItemID) IsNot Nothing Then .SalesOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.SALESORDERLINEID, True)
                If (.BondedPickListItemID) IsNot Nothing Then .ToStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.TOSTOCKLOCATIONID, True)

                If (.BondedPickListItemID) IsNot Nothing Then .BottlingCostExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.BOTTLINGCOSTEXCVAT, True)
                If (.BondedPickListItemID) IsNot Nothing Then .FromRotationNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.FROMROTATIONNO, True)

                If (.BondedPickListItemID) IsNot Nothing Then .MiscCostExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.MISCCOSTEXCVAT, True)

                If (.BondedPickListItemID) IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.NOTES, True)

                If (.BondedPickListItemID) IsNot Nothing Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.PRODUCTFULLNAME, True)
                If (.BondedPickListItemID) IsNot Nothing Then .PurchaseOrderLineNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.PURCHASEORDERLINENOTEXT, True)
                If (.BondedPickListItemID) IsNot Nothing Then .ToItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.TOITEMQTY, True)
                If (.BondedPickListItemID) IsNot Nothing Then .ToRotationNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.TOROTATIONNO, True)

                ' The product selector button is enabled only when the row has a product type.
                ' Example: a new item has no ProductTypeID, so the button gets Disabled.
                If (.ProductTypeID) IsNot Nothing Then
                    .ToProductIDSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
                Else
                    .ToProductIDSelector_Button.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If
                If (.BondedPickListItemID) IsNot Nothing Then .ToProductID = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(QUAVIRA.Common.DAL.Silos.BondedPickListItem.Fields.TOPRODUCTID, True)
                ' Refreshes the selector text from whatever ToProductID now holds.
                ToProductIDSelector_SetDisplayValue()

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                ' Outside the Try, so a load that throws leaves IsDirty as it was.
                IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Called by Configuration.ShowScreen once the first Refresh has loaded the controls.
        ''' </summary>
        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Looks up the product by id through Product_Search, passing only the id, and shows the
        ''' first row's full name. No id or no matching row leaves the selector empty, and a failed
        ''' search throws ScreenDataException.
        ''' </summary>
        Public Sub ToProductIDSelector_SetDisplayValue()
            With _cfg.Fields
                If .ToProductID IsNot Nothing Then
                    Dim c As CacheItem = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ToProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
                    If Not c.Success Then Throw New ScreenDataException(c)
                    Dim dt As DataTable = c.Data
                    If GeneralHelpers.IsNotEmpty(dt) Then
                        .ToProductIDSelector.Value = dt.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString()
                    Else
                        .ToProductIDSelector.Value = Nothing
                    End If
                Else
                    .ToProductIDSelector.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Collects one message for each cost or quantity box whose value is below its MinValue;
        ''' empty boxes are not checked. Every message goes into one CRLF-joined box. Example: To
        ''' Item Qty -1 with MinValue 0 adds one line, so it returns False and the save should not
        ''' proceed.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields
                Const separator As String = vbCrLf
                Dim items As New List(Of String)

                If .BottlingCostExcVATTextBox.Value IsNot Nothing AndAlso .BottlingCostExcVATTextBox.Value < .BottlingCostExcVATTextBox.MinValue Then items.Add("* Bottling Cost Exc VAT is less than the minimum value (" & .BottlingCostExcVATTextBox.MinValue.ToString() & ")")
                If .MiscCostExcVATTextBox.Value IsNot Nothing AndAlso .MiscCostExcVATTextBox.Value < .MiscCostExcVATTextBox.MinValue Then items.Add("* Misc Cost Exc VAT is less than the minimum value (" & .MiscCostExcVATTextBox.MinValue.ToString() & ")")
                If .ToItemQtyTextBox.Value IsNot Nothing AndAlso .ToItemQtyTextBox.Value < .ToItemQtyTextBox.MinValue Then items.Add("* To Item Qty is less than the minimum value (" & .ToItemQtyTextBox.MinValue.ToString() & ")")

                If items.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(separator, items), False)

                Return items.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Sends the hidden ids and the current control values to BondedPickListItem.Save in one
        ''' call. On failure, errors other than validation errors are logged and the user message is
        ''' shown. HasRowVersionValidation is copied from the result in both cases, and the return
        ''' value is the result's Success.
        ''' </summary>
        Public Function Main_Save() As Boolean
            Dim result As ProcResult

            With _cfg.Fields
                result = RENNONOR.DataLayer.BondedPickListItem.Save(
                 .ActualItemQty,
                 .BondedPickListID,
                 .BondedPickListItemID,
                 .BottlingCostExcVATTextBox.Value,
                 .FromRotationNoTextBox.Value,
                 .FromStockLocationID,
                 .MiscCostExcVATTextBox.Value,
                 .ProductID,
                 .PurchaseOrderLineID,
                 .SalesOrderLineID,
                 .ToItemQtyTextBox.Value,
                 .ToProductID,
                 .ToRotationNoTextBox.Value,
                 .ToStockLocationID,
                 .NotesTextBox.Value)
                If result.Success Then
                    ' Stores the returned id, so a new item is treated as an existing row from
                    ' then on and later refreshes load it.
                    .BondedPickListItemID = result.ReturnValue
                    IsDirty = False
                Else
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function

    End Class
End Namespace
