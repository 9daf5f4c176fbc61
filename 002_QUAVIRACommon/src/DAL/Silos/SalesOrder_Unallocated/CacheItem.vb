' Cache entry for one ClientID, supplying the parameter list that Get sends to the stored
' procedure.
Imports QUAVIRA.Common.DAL.Framework

Imports System.Data.SqlClient

Namespace DAL.Silos.SalesOrder_Unallocated
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ClientID As Integer?

    ''' <summary>
    ''' Builds a new one-item list on every read, holding ClientID as an Int input parameter.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        SQLParameters = New List(Of SqlParameter)
        SQLParameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
    End Get
    End Property

    ''' <summary>
    ''' Another fresh list copying SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
        LinqParameters = New List(Of SqlParameter)
        LinqParameters.AddRange(SQLParameters)
    End Get
    End Property


    Public Sub New()

    End Sub


    Public Sub New(ClientID As Integer?)

        Me.ClientID = ClientID

    End Sub


End Class
End Namespace
