' Defines the cache item for the composite location list. SQLParameters always returns an empty
' list, so the stored procedure is called with no arguments, and LinqParameters copies that empty
' list. CacheExpiry is declared with no members.
Imports QUAVIRA.Common.DAL.Intersilo.Location_CompositeList
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.DTO
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Enums
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports System.Linq.Expressions

Namespace DAL.Silos.Location_CompositeList
  
  Public Class CacheExpiry
  End Class
  
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)()
        Return parameters
      End Get
    End Property
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)()
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property
    Public Sub New()
    End Sub
#Region "Cache Filtering"
    'KEEP THIS AT BOTTOM OF CLASS
#End Region
  End Class
End Namespace
