' Cache entry for the email list query: it extends the framework CacheItem with the
' ClientStatementID key and builds the stored-procedure parameter list from that key on demand.
Namespace DAL.Silos.ClientStatement_EmailList

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

#Region "Properties"

    Public Property ClientStatementID As Integer?

    ''' <summary>
    ''' Rebuilt on each read, so each caller gets its own SqlParameter objects carrying the current
    ''' ClientStatementID.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.Input, ClientStatementID))

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Another fresh list holding the same single parameter.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Leaves ClientStatementID as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

    Public Sub New(ByVal ClientStatementID As Integer?)
        Me.ClientStatementID = ClientStatementID
    End Sub

End Class
End Namespace
