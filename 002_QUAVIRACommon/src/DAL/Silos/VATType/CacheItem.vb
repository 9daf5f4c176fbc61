Imports System.Data.SqlClient


Namespace DAL.Silos.VATType
''' <summary>
''' Cache item for VAT type lookups; it adds only the parameter lists used to call the stored
''' procedure.
''' </summary>
Public Class CacheItem
  Inherits Framework.CacheItem

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' Always empty, and each read builds a new list.
      Dim parameters As New List(Of SqlParameter)

      '  Not used, VATType.usp_GetVATType does not have any parameters.

      Return parameters

    End Get
  End Property

  ''' <remarks>
  ''' LINQ looks for variables then it's parameter list.  In VATType's
  ''' usp_GetVATType no parameters so it looks for variables names that match
  ''' the usp's sql parameter names.
  ''' </remarks>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      ' Copied from SQLParameters, so it is empty too.
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property


End Class
End Namespace
