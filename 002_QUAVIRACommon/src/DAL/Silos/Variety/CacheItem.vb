' Describes one Variety read: the search text that keys it in the API cache, and the
' stored-procedure parameters built from that text, on top of the Framework.CacheItem base.
' SQLParameters builds a new DBSearchText parameter list on each read. LinqParameters returns
' another new list filled from one SQLParameters read.
Imports System.Data.SqlClient

Namespace DAL.Silos.Variety
Public Class CacheItem : Inherits Framework.CacheItem

    Public Property DBSearchText As String


    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get

            Dim parameters As New List(Of SqlParameter)

            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))

            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get

            Dim parameters As New List(Of SqlParameter)

            parameters.AddRange(SQLParameters)

            Return parameters

        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(DBSearchText As String)
        MyBase.New()

        Me.DBSearchText = DBSearchText
    End Sub

End Class
End Namespace
