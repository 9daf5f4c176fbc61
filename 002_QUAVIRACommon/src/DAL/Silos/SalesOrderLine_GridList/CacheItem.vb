' Holds the request key for the grid list cache, a nullable SalesOrderID, and turns it into the
' stored procedure's parameters.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLine_GridList
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ' <to-document>

    ' <parameter direction="IN" sqlDbType="Int">SalesOrderID</parameter>

    ' </to-document>

    Public Property SalesOrderID() As Integer?

    ' <to-document>

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            ' A new list is built on every read, holding one Int input parameter named
            ' SalesOrderID that takes the current property value. The API reads this property
            ' twice per load.
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID))
            Return parameters
        End Get
    End Property

    ' </to-document>

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

#Region "Constructors"

    ''' <summary>
    ''' Leaves SalesOrderID as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub

#End Region

End Class
End Namespace
