' Gathers one shared GridColumn reference for each column of the product item cost grid inside the
' partial Fields class, so any code in the class can reach a column by name. Every member is
' Shared, so the references are global rather than per form instance. Each one stays Nothing until
' something assigns it.
Imports CloudStreet.WinForms.Controls.Grids

Namespace Product.Details

  Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Although declared as a Structure, this holds no instance data. Every property is Shared, so
    ''' creating an instance gives no separate copies of the columns.
    ''' </summary>
    Friend Structure ProductItemCostGrid_Columns
      ''' <summary>
      ''' The first six columns hold row state and error display (valid, changed, deleted, flag,
      ''' button, text), kept apart from the cost data below.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      Public Shared Property HasDeliveryCost As GridColumn
      Public Shared Property HasDutyCost As GridColumn
      Public Shared Property MaxDeliveryOrderDate As GridColumn
      Public Shared Property MaxDutyOnlyOrderDate As GridColumn
      Public Shared Property MinDeliveryOrderDate As GridColumn
      Public Shared Property MinDutyOnlyOrderDate As GridColumn
      Public Shared Property ProductID As GridColumn
      Public Shared Property ProductItemCostID As GridColumn
      Public Shared Property PurchaseOrderID As GridColumn
      Public Shared Property PurchaseOrderLineID As GridColumn
      Public Shared Property PurchaseOrderNo As GridColumn

      Public Shared Property MovementDateTime As GridColumn
      Public Shared Property PurchaseOrderLineNoText As GridColumn
      Public Shared Property ItemPurchaseQty As GridColumn
      Public Shared Property ItemMovementQty As GridColumn
      Public Shared Property ItemReturnQty As GridColumn
      Public Shared Property ItemNetQty As GridColumn

      ''' <summary>
      ''' Each PreSeparator entry is an ordinary GridColumn placed directly before a block of
      ''' related cost columns. Any reference to one must use the exact numbered name.
      ''' </summary>
      Public Shared Property PreSeparator107408 As GridColumn
      Public Shared Property ItemPurchasePrice As GridColumn
      Public Shared Property CurrencyCode As GridColumn
      Public Shared Property ExchangeRate As GridColumn

      Public Shared Property PreSeparator107393 As GridColumn
      Public Shared Property BottlingMultiplier As GridColumn
      Public Shared Property BottlingItemCost As GridColumn
      Public Shared Property BottlingMiscItemCost As GridColumn

      Public Shared Property PreSeparator107402 As GridColumn
      Public Shared Property ItemDutyCost As GridColumn
      Public Shared Property ItemDutyPriceCorrection As GridColumn
      Public Shared Property ItemPriceCorrection As GridColumn
      Public Shared Property ItemDeliveryCost As GridColumn
      Public Shared Property ItemRedsCost As GridColumn

      Public Shared Property PreSeparator107403 As GridColumn
      Public Shared Property ItemFullCost As GridColumn
      Public Shared Property ItemFullDeliveryCost As GridColumn

      ''' <summary>
      ''' CalcQty stands alone between the full-cost block and the weighting block.
      ''' </summary>
      Public Shared Property CalcQty As GridColumn

      Public Shared Property PreSeparator107399 As GridColumn
      Public Shared Property ItemCostWeighting As GridColumn
      Public Shared Property ItemDeliveryCostWeighting As GridColumn
      ''' <summary>
      ''' GridDropdownButton is the last column declared.
      ''' </summary>
      Public Shared Property GridDropdownButton As GridColumn
    End Structure

  End Class

End Namespace
