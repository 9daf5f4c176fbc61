Imports System.Data.SqlClient

Namespace DAL.Silos.SalesOrderLine_SalesAnalysis_EMailAddress
    ''' <summary>
    ''' Extends the framework CacheItem, so an instance can be handed to the framework's cache-item
    ''' handling as well as supplying query parameters.
    ''' </summary>
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "
        ''' <summary>
        ''' Both ends of the range are optional, and Nothing is passed to the parameter helper as it
        ''' is. Because the parameters are created as SqlDbType.Date, only the day part of each
        ''' value reaches the server.
        ''' </summary>
        Public Property DateFrom As Date?
        Public Property DateTo As Date?

        Public Property DBSearchText As String

        ''' <summary>
        ''' The nullable Integer filters use Nothing to mean "not set". A caller that wants no
        ''' restriction should leave them Nothing rather than 0, because 0 is sent as a real value.
        ''' </summary>
        Public Property AccountManagerUID As Integer?
        Public Property ClientID As Integer?
        Public Property ClientPriceGroupID As Integer?
        Public Property ClientTypeID As Integer?
        Public Property ColourID As Integer?
        ''' <summary>
        ''' Unlike the ID filters, these flags are plain Booleans and can never be Nothing. A False
        ''' flag is therefore always sent as a bit value of 0.
        ''' </summary>
        Public Property IsBiodynamic As Boolean
        Public Property IsFineWine As Boolean
        Public Property IsOrganic As Boolean
        Public Property IsSparkling As Boolean
        Public Property PaymentMethodID As Integer?
        Public Property ProducerID As Integer?
        Public Property ProductCategoryID As Integer?
        Public Property ProductID As Integer?
        Public Property ProductSubCategoryID As Integer?
        Public Property ProductTagID As Integer?
        Public Property ProductTypeID As Integer?
        Public Property RegionID As Integer?
        Public Property SaleByUID As Integer?
        Public Property StockTypeID As Integer?
        Public Property SupplierID As Integer?
        Public Property VarietyID As Integer?

        ''' <summary>
        ''' These two filters are declared and passed apart from the other ID filters, but they are
        ''' handled in the same way: Nothing or an integer.
        ''' </summary>
        Public Property FilterOrderStatusID As Integer?
        Public Property FilterSaleLocationID As Integer?

        Public Property IsAgency As Boolean
        Public Property IsVegan As Boolean
        Public Property IsVegetarian As Boolean
        Public Property IsVindies As Boolean
        ''' <summary>
        ''' These two flags are stored separately and are not worked out from IsAgency and
        ''' IsVindies. Setting IsAgency and IsVindies to True leaves IsAgencyOrVindies False unless
        ''' the caller sets it too.
        ''' </summary>
        Public Property IsAgencyOrVindies As Boolean
        Public Property IsNotAgencyAndNotVindies As Boolean
        Public Property IsCredit As Boolean

        ''' <summary>
        ''' IsDelivery and IsNotDelivery are independent, so both can be True or both False. How
        ''' each combination narrows the results depends on the query that receives the parameters.
        ''' </summary>
        Public Property IsDelivery As Boolean
        Public Property IsNotDelivery As Boolean
        Public Property DeliveryMethodID As Integer?

        ''' <summary>
        ''' The strength bounds are optional and passed as set, with no check here that the minimum
        ''' is at most the maximum.
        ''' </summary>
        Public Property MaxProductStrength As Decimal?
        Public Property MinProductStrength As Decimal?

        Public Property DispatchLocationID As Integer?
        Public Property IsTilburyDispatch As Boolean

#End Region

#Region " SQL Parameters "
        ''' <summary>
        ''' Builds a new list on every read. ADO.NET lets a SqlParameter belong to only one
        ''' command's parameter collection at a time, so a fresh set avoids errors when the same
        ''' item feeds several commands. A caller should read the property once per command rather
        ''' than keeping and reusing one list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                ' Parameters are added in the same order as the property declarations. A consumer
                ' that relies on position rather than name must keep that order when a filter is
                ' added or removed.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, ColourID))
                ' Boolean properties go in as Bit, the nullable integers as Int and the strength
                ' bounds as Decimal. A new property needs a matching SqlDbType here.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PaymentMethodID", SqlDbType.Int, ParameterDirection.Input, PaymentMethodID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, ProductTagID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SaleByUID", SqlDbType.Int, ParameterDirection.Input, SaleByUID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VarietyID", SqlDbType.Int, ParameterDirection.Input, VarietyID))

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("FilterOrderStatusID", SqlDbType.Int, ParameterDirection.Input, FilterOrderStatusID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("FilterSaleLocationID", SqlDbType.Int, ParameterDirection.Input, FilterSaleLocationID))

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, IsAgency))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, IsVindies))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, IsAgencyOrVindies))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, IsNotAgencyAndNotVindies))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsCredit", SqlDbType.Bit, ParameterDirection.Input, IsCredit))

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsDelivery", SqlDbType.Bit, ParameterDirection.Input, IsDelivery))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsNotDelivery", SqlDbType.Bit, ParameterDirection.Input, IsNotDelivery))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))

                ' The Decimal parameters are created without any precision or scale set in this
                ' class. Any such setting comes from the helper.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MaxProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MaxProductStrength))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MinProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MinProductStrength))

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLocationID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsTilburyDispatch", SqlDbType.Bit, ParameterDirection.Input, IsTilburyDispatch))

                ' The list holds one parameter per property, 40 in total.
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Copies the result of SQLParameters into a separate list. Because SQLParameters builds
        ''' new parameter objects on each read, this list shares no SqlParameter instances with an
        ''' earlier read of either property.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property
#End Region


#Region " CTors "
        ''' <summary>
        ''' Leaves every nullable filter and DBSearchText as Nothing and every flag False. Callers
        ''' can then set only the properties they need.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are positional, listed in property declaration order. Many neighbouring
        ''' arguments share a type, Boolean or Integer?, so swapping two of them still compiles and
        ''' silently moves a filter. Named arguments guard against that.
        ''' </summary>
        Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?,
            ByVal DBSearchText As String,
            ByVal AccountManagerUID As Integer?, ByVal ClientID As Integer?, ByVal ClientPriceGroupID As Integer?, ByVal ClientTypeID As Integer?, ByVal ColourID As Integer?, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal PaymentMethodID As Integer?, ByVal ProducerID As Integer?, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTagID As Integer?, ByVal ProductTypeID As Integer?, ByVal RegionID As Integer?, ByVal SaleByUID As Integer?, ByVal StockTypeID As Integer?, ByVal SupplierID As Integer?, ByVal VarietyID As Integer?,
            ByVal FilterOrderStatusID As Integer?, ByVal FilterSaleLocationID As Integer?,
            ByVal IsAgency As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal IsVindies As Boolean, ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean, ByVal IsCredit As Boolean,
            ByVal IsDelivery As Boolean, ByVal IsNotDelivery As Boolean, ByVal DeliveryMethodID As Integer?,
            ByVal MaxProductStrength As Decimal?, ByVal MinProductStrength As Decimal?,
            ByVal DispatchLocationID As Integer?, ByVal IsTilburyDispatch As Boolean)
            ' Me is required throughout because each argument has the same name as its property.
            ' Without Me, each assignment would write the argument to itself and leave the
            ' property unset.
            Me.DateFrom = DateFrom
            Me.DateTo = DateTo

            Me.DBSearchText = DBSearchText

            Me.AccountManagerUID = AccountManagerUID
            Me.ClientID = ClientID
            Me.ClientPriceGroupID = ClientPriceGroupID
            Me.ClientTypeID = ClientTypeID
            Me.ColourID = ColourID
            Me.IsBiodynamic = IsBiodynamic
            Me.IsFineWine = IsFineWine
            Me.IsOrganic = IsOrganic
            Me.IsSparkling = IsSparkling
            Me.PaymentMethodID = PaymentMethodID
            Me.ProducerID = ProducerID
            Me.ProductCategoryID = ProductCategoryID
            Me.ProductID = ProductID
            Me.ProductSubCategoryID = ProductSubCategoryID
            Me.ProductTagID = ProductTagID
            Me.ProductTypeID = ProductTypeID
            Me.RegionID = RegionID
            Me.SaleByUID = SaleByUID
            Me.StockTypeID = StockTypeID
            Me.SupplierID = SupplierID
            Me.VarietyID = VarietyID

            Me.FilterOrderStatusID = FilterOrderStatusID
            Me.FilterSaleLocationID = FilterSaleLocationID

            ' The agency and vegan group of flags is copied as given, with no derivation between
            ' IsAgency, IsVindies and their combined forms.
            Me.IsAgency = IsAgency
            Me.IsVegan = IsVegan
            Me.IsVegetarian = IsVegetarian
            Me.IsVindies = IsVindies
            Me.IsAgencyOrVindies = IsAgencyOrVindies
            Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
            Me.IsCredit = IsCredit

            Me.IsDelivery = IsDelivery
            Me.IsNotDelivery = IsNotDelivery
            Me.DeliveryMethodID = DeliveryMethodID

            ' Stores the bounds in the order they are declared, maximum before minimum. That is
            ' the reverse of the usual min-then-max order, so positional callers must pass them
            ' the same way.
            Me.MaxProductStrength = MaxProductStrength
            Me.MinProductStrength = MinProductStrength

            Me.DispatchLocationID = DispatchLocationID
            ' After this assignment every property has been set from its argument. Reading
            ' SQLParameters now yields all 40 values as passed in.
            Me.IsTilburyDispatch = IsTilburyDispatch
        End Sub
#End Region

    End Class
End Namespace
