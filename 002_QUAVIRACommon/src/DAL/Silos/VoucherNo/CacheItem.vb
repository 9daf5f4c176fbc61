Imports System.Data.SqlClient

Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.VoucherNo
''' <summary>
''' Cache item for one usp_GetVoucherNo call, keyed by the requested VoucherNo.
''' </summary>
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property VoucherNo As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)

      ' Always sends the VoucherNo parameter, even when no voucher was requested.
      parameters.Add(ParameterHelper.CreateParameter("VoucherNo", SqlDbType.Int, ParameterDirection.Input, VoucherNo))

      Return parameters
    End Get
  End Property

  ''' <remarks>
  ''' LINQ looks for variables then it's parameter list.  In VoucherNos's usp_GetVoucherNo
  ''' only the VoucherNo is passed as a parameter and is stored in the variable VoucherNo.
  ''' </remarks>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property


  ''' <summary>
  ''' Leaves VoucherNo as Nothing.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Sub New(VoucherNo As Integer?)
    Me.VoucherNo = VoucherNo
  End Sub

End Class
End Namespace
