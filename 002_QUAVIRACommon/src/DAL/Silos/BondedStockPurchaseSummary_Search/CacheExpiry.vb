' Holds no state; the class has only an empty public constructor.
Imports System.Data.SqlClient

Namespace DAL.Silos.BondedStockPurchaseSummary_Search

    Public Class CacheExpiry

        Public Sub New()
        End Sub

    End Class

End Namespace
