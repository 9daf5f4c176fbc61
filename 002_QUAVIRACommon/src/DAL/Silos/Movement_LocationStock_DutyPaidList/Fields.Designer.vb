Option Strict On
Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.DAL.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient

Namespace DAL.Silos.Movement_LocationStock_DutyPaidList

Public Module Fields

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ColourID.</summary>
    Public COLOURID As String = "COLOURID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.DaysSinceLastSale.</summary>
    Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.DefaultStockLocationName.</summary>
    Public DEFAULTSTOCKLOCATIONNAME As String = "DEFAULTSTOCKLOCATIONNAME"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.HasStock.</summary>
    Public HASSTOCK As String = "HASSTOCK"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsActive.</summary>
    Public ISACTIVE As String = "ISACTIVE"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsAgency.</summary>
    Public ISAGENCY As String = "ISAGENCY"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsAgencyOrVindies.</summary>
    Public ISAGENCYORVINDIES As String = "ISAGENCYORVINDIES"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsBioDynamic.</summary>
    Public ISBIODYNAMIC As String = "ISBIODYNAMIC"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsFineWine.</summary>
    Public ISFINEWINE As String = "ISFINEWINE"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsNotAgencyAndNotVindies.</summary>
    Public ISNOTAGENCYANDNOTVINDIES As String = "ISNOTAGENCYANDNOTVINDIES"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsOrganic.</summary>
    Public ISORGANIC As String = "ISORGANIC"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsSparkling.</summary>
    Public ISSPARKLING As String = "ISSPARKLING"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsVegan.</summary>
    Public ISVEGAN As String = "ISVEGAN"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsVegetarian.</summary>
    Public ISVEGETARIAN As String = "ISVEGETARIAN"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.IsVindies.</summary>
    Public ISVINDIES As String = "ISVINDIES"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ItemCostPrice.</summary>
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.LocationID.</summary>
    Public LOCATIONID As String = "LOCATIONID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.LocationName.</summary>
    Public LOCATIONNAME As String = "LOCATIONNAME"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.Margin.</summary>
    Public MARGIN As String = "MARGIN"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductCategoryID.</summary>
    Public PRODUCTCATEGORYID As String = "PRODUCTCATEGORYID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductFullName.</summary>
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductID.</summary>
    Public PRODUCTID As String = "PRODUCTID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductNoText.</summary>
    Public PRODUCTNOTEXT As String = "PRODUCTNOTEXT"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductSubCategoryID.</summary>
    Public PRODUCTSUBCATEGORYID As String = "PRODUCTSUBCATEGORYID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductTagID.</summary>
    Public PRODUCTTAGID As String = "PRODUCTTAGID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductTypeID.</summary>
    Public PRODUCTTYPEID As String = "PRODUCTTYPEID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.ProductVarietyID.</summary>
    Public PRODUCTVARIETYID As String = "PRODUCTVARIETYID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.RegionID.</summary>
    Public REGIONID As String = "REGIONID"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.RetailPrice.</summary>
    Public RETAILPRICE As String = "RETAILPRICE"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.StockQty.</summary>
    Public STOCKQTY As String = "STOCKQTY"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.StockValue.</summary>
    Public STOCKVALUE As String = "STOCKVALUE"

    ''' <summary>Field for Movement_LocationStock_DutyPaidList.SupplierID.</summary>
    Public SUPPLIERID As String = "SUPPLIERID"

    Public PRODUCERID As String = "PRODUCERID"

    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
End Module

End Namespace
