' Describes one Address_List request for the framework cache: an optional ClientID plus the
' stored-procedure parameters built from it. The API's Get finds cached items by ClientID and
' hands SQLParameters to its command.
Imports System.Collections.Generic

Imports System.Data.SqlClient

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Address_List
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?

    ''' <summary>
    ''' Builds fresh SqlParameter objects on each read, which matters because a parameter can belong
    ''' to only one command's collection and Get reads this property twice.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)

        Get
            Dim parameters = New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("ClientID",
                                        SqlDbType.Int,
                                        ParameterDirection.Input,
                                        ClientID))

            Return parameters
        End Get

    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)

        Get
            Dim parameters = New List(Of SqlParameter)

            'transfer each SQL parameter across to the Linq parameter list.
            parameters.AddRange(SQLParameters)

            Return parameters
        End Get

    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientID? As Integer)
        Me.ClientID = ClientID
    End Sub

End Class
End Namespace
