' Describes the lookup key for a single bonded pick list item and turns it into stored-procedure
' parameters for the shared cache framework. The item ID is the only key, so both parameter lists
' carry just that one Input parameter.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.BondedPickListItem
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"

    ' ----------------------------------------------------------------
    ' KEYS
    ' ----------------------------------------------------------------

    Public Property BondedPickListItemID As Integer?

    ' ----------------------------------------------------------------
    ' SQL PARAMETERS
    ' ----------------------------------------------------------------

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get

            ' A fresh list is built on each read, so a caller can add to the list it receives
            ' without changing what later reads return.
            Dim parameters As New List(Of SqlParameter)

            parameters.Add(CreateParameter("BondedPickListItemID", SqlDbType.Int, ParameterDirection.Input, BondedPickListItemID))

            Return parameters

        End Get
    End Property

    ' ----------------------------------------------------------------
    ' LINQ PARAMETERS
    ' ----------------------------------------------------------------

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get

            Dim parameters As New List(Of SqlParameter)

            ' Holds the same single parameter as SQLParameters, wrapped in a new list.
            parameters.AddRange(SQLParameters)

            Return parameters

        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(BondedPickListItemID As Integer?)
        Me.BondedPickListItemID = BondedPickListItemID
    End Sub

#End Region

End Class
End Namespace
