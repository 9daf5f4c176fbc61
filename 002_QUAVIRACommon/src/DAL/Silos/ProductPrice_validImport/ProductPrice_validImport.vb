' Holds the cache item and column names for the ProductPrice_validImport data cached by its API
' class. The API copies SQLParameters into Parameters and adds that list to the stored procedure
' command, so the procedure runs with no parameters. Each Fields string equals its own identifier.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductPrice_validImport
Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Builds a new, empty list on every read, so no parameter object is shared between calls.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate new list, so this list is empty too.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

End Class

Public Module Fields

    Public CLIENTTYPENAME As String = "CLIENTTYPENAME"
    Public ISVALID As String = "ISVALID"
    Public ITEMCOSTPRICE As String = "ITEMCOSTPRICE"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PRODUCTTYPENAME As String = "PRODUCTTYPENAME"
    Public RRP As String = "RRP"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public ERRORMESSAGE As String = "ERRORMESSAGE"
    Public ROWNO As String = "ROWNO"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public PRODUCTPRICEID As String = "PRODUCTPRICEID"

End Module
End Namespace
