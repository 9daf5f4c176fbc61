' Describes one cached ClientPrice lookup keyed by an optional ClientPriceID, and turns that key
' into the SQL parameter list used for the lookup. LinqParameters returns a new list that holds
' the same parameters.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientPrice
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ClientPriceID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                ' The parameter is built even when ClientPriceID is Nothing;
                ' ParameterHelper.CreateParameter decides the value that is sent.
                parameters.Add(ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, Me.ClientPriceID))
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal ClientPriceID As Integer?)
            Me.ClientPriceID = ClientPriceID
        End Sub

    End Class
End Namespace
