Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL

Namespace DAL.Silos.VATRate
''' <summary>
''' Filter for the VAT rate cache. One item holds the master rows, and ApplyLinq produces a filtered
''' copy.
''' </summary>
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' True keeps only current rows. False applies no filter, so current and non-current rows are
    ''' both kept.
    ''' </summary>
    Public Property [IsCurrent] As Boolean
    ''' <summary>
    ''' Nothing applies no filter on VAT type.
    ''' </summary>
    Public Property [VATTypeID] As Nullable(Of Integer)
    ''' <summary>
    ''' True keeps only standard rows. False applies no filter.
    ''' </summary>
    Public Property [IsStandard] As Boolean


    ''' <summary>
    ''' Dual purpose: These parameters are used in two scenarios:
    ''' 1. These parameters are passed to the SP when not using linq (using a filter populated entity)
    ''' 2. The master cache is filtered using these parameters to produce a new list
    ''' The master cache only has the base parameters
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters = New List(Of SqlParameter)

            parameters.Add(ParameterHelper.CreateParameter("IsCurrent", SqlDbType.Bit, ParameterDirection.Input, Me.IsCurrent))
            parameters.Add(ParameterHelper.CreateParameter("VATTypeID", SqlDbType.Int, ParameterDirection.Input, Me.VATTypeID))
            parameters.Add(ParameterHelper.CreateParameter("IsStandard", SqlDbType.Bit, ParameterDirection.Input, Me.IsStandard))

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Dual purpose: These parameters are used in two scenarios:
    ''' 1. These parameters are passed to the SP when not using linq (using a filter populated entity)
    ''' 2. The master cache is filtered using these parameters to produce a new list
    ''' The master cache only has the base parameters
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters = New List(Of SqlParameter)
            ' Always the same three entries as SQLParameters, in a new list.
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal IsCurrent As Boolean, ByVal VATTypeID As Nullable(Of Integer), ByVal IsStandard As Boolean)
        Me.IsCurrent = IsCurrent
        Me.VATTypeID = VATTypeID
        Me.IsStandard = IsStandard

    End Sub


    Public Function ApplyLinq(
                        ByVal [IsCurrent] As Boolean,
                        ByVal [VATTypeID] As Nullable(Of Integer),
                        ByVal [IsStandard] As Boolean
                        ) As CacheItem


        ' The constructor values are overwritten just below, so the filter comes from the
        ' arguments and not from this item.
        Dim result As CacheItem = New CacheItem(Me.IsCurrent, Me.VATTypeID, Me.IsStandard)

        result.IsCurrent = IsCurrent
        result.VATTypeID = VATTypeID
        result.IsStandard = IsStandard

        ' Identity, expiry, procedure and IsMaxRows carry over, so a filtered result still reports
        ' that its master was truncated.
        result.CacheItemID = Me.CacheItemID
        result.CacheExpiryMins = Me.CacheExpiryMins

        result.ExpiryDateTime = Me.ExpiryDateTime
        result.ProcName = Me.ProcName
        result.RootName = Me.RootName
        result.RootDisplayName = Me.RootDisplayName
        result.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim rows As IEnumerable(Of DataRow)
            ' ToList runs the predicate inside the Try below, so a filter error is wrapped.
            Try

                rows = Me.MasterData.AsEnumerable().Where(Function(row)
                                                              If result.IsCurrent Then
                                                                  ' Field(Of Boolean) cannot read a DBNull cell and
                                                                  ' throws instead.
                                                                  If result.IsCurrent AndAlso row.Field(Of Boolean)(Fields.ISCURRENT) Then
                                                                  Else
                                                                      Return False
                                                                  End If
                                                              End If

                                                              Dim tmpVATTypeID = result.VATTypeID
                                                              If tmpVATTypeID IsNot Nothing Then
                                                                  ' A row whose VATTYPEID is null compares as Nothing,
                                                                  ' which If treats as False, so that row is dropped
                                                                  ' when a type filter is set.
                                                                  If tmpVATTypeID IsNot Nothing AndAlso (row.Field(Of Nullable(Of Integer))(Fields.VATTYPEID) = tmpVATTypeID) Then
                                                                  Else
                                                                      Return False
                                                                  End If
                                                              End If

                                                              If result.IsStandard Then
                                                                  If result.IsStandard AndAlso row.Field(Of Boolean)(Fields.ISSTANDARD) Then
                                                                  Else
                                                                      Return False
                                                                  End If
                                                              End If
                                                              Return True

                                                          End Function).Select(Function(row) row)
                rows = rows.ToList()
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for VATRate", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so no match falls back to an empty
            ' clone.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                result.MasterData = rows.CopyToDataTable()
            Else
                'We need to keep the Schema
                result.MasterData = Me.MasterData.Clone()
            End If
        Else
            'Nothing changes just copy everything
            result.MasterData = Me.MasterData.Copy()

        End If

        Return result

    End Function

End Class

''' <summary>
''' Column names of the fetched VAT rate table, read by the filter in ApplyLinq.
''' </summary>
Public Module Fields
    Public DATEFROM As String = "DATEFROM"
    Public DATETO As String = "DATETO"
    Public ISCURRENT As String = "ISCURRENT"
    Public VATRATE As String = "VATRATE"
    Public VATRATEID As String = "VATRATEID"
    Public VATTYPEID As String = "VATTYPEID"
    Public ISSTANDARD As String = "ISSTANDARD"
End Module
End Namespace
