' Holds the key for one cached lookup and turns it into the stored procedure's input parameter.
' Get builds an item from SalesOrderID, matches cached items on that property and sends
' SQLParameters to the database.
Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers.ParameterHelper
Imports System.Data
Imports System.Data.SqlClient

Namespace DAL.Silos.Address_SalesOrderInvoiceList

  Public Class CacheItem
    Inherits Framework.CacheItem

#Region "General Properties"

    Public Property SalesOrderID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)

        ' A new one-item list is built on every read, so it always reflects the current
        ' SalesOrderID.
        parameters.Add(CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        Return parameters
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SQLParameter)
        parameters.AddRange(SQLParameters)

        Return parameters
      End Get
    End Property

#End Region

#Region "Constructors"

    Sub New()
      MyBase.New
    End Sub

    Sub New(SalesOrderID As Integer?)
      MyBase.New

      Me.SalesOrderID = SalesOrderID
    End Sub

#End Region

  End Class

End Namespace
