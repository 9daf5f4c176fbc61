Imports CloudStreet.WinForms.Interfaces

Namespace BrokingBondedStock.Editor
  ''' <summary>
  ''' Carries up to four optional IDs for opening the editor. Setting any of them to a value marks
  ''' the call as having a spawn value.
  ''' </summary>
  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Each setter sets HasSpawnCallValue only when the value is present and never clears it.
    ''' Example: ClientID = 5 sets the flag, and a later ClientID = Nothing leaves it True.
    ''' </summary>
    Private _BrokingBondedStockID As Integer? = Nothing
    Public Property BrokingBondedStockID As Integer?
      Get
        Return _BrokingBondedStockID
      End Get
      Set(value As Integer?)
        _BrokingBondedStockID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Same sticky flag rule as BrokingBondedStockID.
    ''' </summary>
    Private _ClientID As Integer? = Nothing
    Public Property ClientID As Integer?
      Get
        Return _ClientID
      End Get
      Set(value As Integer?)
        _ClientID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Same sticky flag rule as BrokingBondedStockID.
    ''' </summary>
    Private _LocationID As Integer? = Nothing
    Public Property LocationID As Integer?
      Get
        Return _LocationID
      End Get
      Set(value As Integer?)
        _LocationID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    ''' <summary>
    ''' Same sticky flag rule as BrokingBondedStockID.
    ''' </summary>
    Private _ProductID As Integer? = Nothing
    Public Property ProductID As Integer?
      Get
        Return _ProductID
      End Get
      Set(value As Integer?)
        _ProductID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property


  End Class
End Namespace
