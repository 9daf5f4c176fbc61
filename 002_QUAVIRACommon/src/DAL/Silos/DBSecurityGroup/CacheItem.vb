Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.DBSecurityGroup
''' <summary>
''' Cached security-group rows; the IsUserConfigurable flag decides which rows ApplyLinq keeps.
''' </summary>
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Properties and Methods"
    ''' <summary>
    ''' Properties
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>These properties are seperated out from the existing class so that they are generated in their positions</remarks>
    Public Property IsUserConfigurable As Boolean
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsUserConfigurable", SqlDbType.Bit, ParameterDirection.Input, IsUserConfigurable))
            Return parameters
        End Get
    End Property
    ''' <summary>
    ''' Returns a new list on each call, so callers can add to it without changing SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Empty constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    ''' <param name="IsUserConfigurable"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal IsUserConfigurable As Boolean)
        Me.IsUserConfigurable = IsUserConfigurable
    End Sub

    ''' <summary>
    ''' Applies the Linq Parameters and returns the the Item
    ''' </summary>
    ''' <param name="IsUserConfigurable"></param>
    ''' <remarks>Add any additional Where filters here, add a statement specifically for each parameter
    ''' <example>
    ''' If Not Me.Name Is Nothing Then
    '''     item = (From g In item Where g.Name = Me.Name)
    ''' End If
    ''' <code>Sample Code
    ''' </code>
    ''' </example></remarks>
    Public Function ApplyLinq(ByVal IsUserConfigurable As Boolean) As CacheItem
        ' The constructor value is overwritten below by the argument, and the argument is what the
        ' filter uses.
        Dim siloItem As New CacheItem(Me.IsUserConfigurable)

        With siloItem
            .IsUserConfigurable = IsUserConfigurable
            .CacheItemID = Me.CacheItemID
            .CacheExpiryMins = Me.CacheExpiryMins
            .ExpiryDateTime = Me.ExpiryDateTime
            .ProcName = Me.ProcName
            .RootName = Me.RootName
            .RootDisplayName = Me.RootDisplayName
            .IsMaxRows = Me.IsMaxRows

            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim linqResults As IEnumerable(Of DataRow)
                Try
                    ' False keeps every row; True keeps only rows whose ISUSERCONFIGURABLE column
                    ' is set.
                    linqResults = From row In Me.MasterData
                                  Where _
                        (.IsUserConfigurable = False) OrElse
                        (.IsUserConfigurable = True AndAlso row.Field(Of Boolean)(Fields.ISUSERCONFIGURABLE))
                                  Select row
                    linqResults = linqResults.ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for DBSecurityGroup", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so an empty result falls back to
                ' Clone, which copies the columns but no rows.
                If Not linqResults Is Nothing AndAlso linqResults.Count > 0 Then
                    .MasterData = linqResults.CopyToDataTable
                Else
                    .MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy takes both schema and rows, so the new item never shares a table with this
                ' one.
                .MasterData = Me.MasterData.Copy
            End If

        End With

        Return siloItem
    End Function

#End Region

End Class

''' <summary>
''' Column names used to look up fields in MasterData rows.
''' </summary>
Public Module Fields
    Public ADMINNAME As String = "ADMINNAME"
    Public SECURITYGROUPID As String = "SECURITYGROUPID"
    Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
    Public ISSYSTEM As String = "ISSYSTEM"
    Public ISUNIVERSALFULLACCESS As String = "ISUNIVERSALFULLACCESS"
    Public ISUSERCONFIGURABLE As String = "ISUSERCONFIGURABLE"
End Module
End Namespace
