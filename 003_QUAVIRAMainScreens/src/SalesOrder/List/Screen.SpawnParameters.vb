Imports CloudStreet
Imports WinForms = CloudStreet.WinForms

Namespace SalesOrder.List
  ''' <summary>
  ''' Optional starting filters for the sales order list. Any property left as Nothing means no
  ''' starting value for that filter.
  ''' </summary>
  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

#Region "INTERFACE IMPLEMENTATIONS"

    ''' <summary>
    ''' Defines whether a SpawnCall has values (whereas for some screens no values are provided)
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Will automatically be set to TRUE if a value is set upon a public SpawnParameter property</remarks>
    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Defines whether a FilteredSpawnCall has values (whereas for some screens no values are provided)
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Will automatically be set to TRUE if a value is set upon a public SpawnParameter property</remarks>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region 'INTERFACE IMPLEMENTATIONS

#Region "DEFAULT FILTER VALUES"

    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
      Get
        Return _ClientID
      End Get
      Set(value As Integer?)
        _ClientID = value
        ' The setters only ever set the flags to True. Setting a value back to Nothing leaves both
        ' flags True, so once any filter has been given, the object still reports spawn values.
        If value IsNot Nothing Then HasSpawnCallValue = True
        If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' The setter does not compare this value with OrderToDate, so any range order is accepted as
    ''' given.
    ''' </summary>
    Private _OrderFromDate As Date? = Nothing
    Public Property OrderFromDate As Date?
      Get
        Return _OrderFromDate
      End Get
      Set(value As Date?)
        _OrderFromDate = value
        If value IsNot Nothing Then HasSpawnCallValue = True
        If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _OrderToDate As Date? = Nothing
    Public Property OrderToDate As Date?
      Get
        Return _OrderToDate
      End Get
      Set(value As Date?)
        _OrderToDate = value
        If value IsNot Nothing Then HasSpawnCallValue = True
        If value IsNot Nothing Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

#End Region 'DEFAULT FILTER VALUES

#Region "DEFAULT GRID VALUES"


#End Region 'DEFAULT GRID VALUES

  End Class


End Namespace
