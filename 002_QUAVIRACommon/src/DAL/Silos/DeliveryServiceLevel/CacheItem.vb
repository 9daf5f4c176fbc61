' Derives a cache item for DeliveryServiceLevel that exposes its query parameters; both lists are
' built fresh on each read and are always empty.
Namespace DAL.Silos.DeliveryServiceLevel

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region "Construction and Destruction"
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns a new, empty list on each access, so the stored procedure is called without
        ''' parameters.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)

                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                ' Copies the SQLParameters result, so changing this list never affects the item.
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property
#End Region

    End Class

End Namespace
