' Holds the nullable address ID that keys a cached address entry and turns it into
' stored-procedure parameters; LinqParameters copies whatever SQLParameters builds into a new
' list.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Address

Public Class CacheItem
    Inherits Framework.CacheItem


#Region "Properties"
    Public Property AddressID As Integer?
#End Region

#Region "SQL Parameters"
    ''' <summary>
    ''' Each read builds new parameter objects, because an ADO.NET SqlParameter cannot belong to two
    ''' commands' parameter collections at once.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)()
            parameters.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, Me.AddressID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    Public Sub New(ByVal AddressID As Integer?)
        Me.AddressID = AddressID
    End Sub
#End Region


End Class

End Namespace
