Imports CloudStreet

Namespace BrokingStock_Move.Editor
''' <summary>
''' Carries the stock item this editor opens with.
''' </summary>
Public Class SpawnParameters
    Implements WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Gets or sets a value indicating whether this instance has spawn call value.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance has spawn call value; otherwise, <c>false</c>.
    ''' </value>
    Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Gets or sets a value indicating whether [this HasSpawnCallValue has visible filter spawn call value].
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if [this HasSpawnCallValue has visible filter spawn call value]; otherwise, <c>false</c>.
    ''' </value>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Gets or sets the current stock identifier.
    ''' </summary>
    ''' <value>The current stock identifier.</value>
    Public Property CurrentStockID As Integer?
        Set(value As Integer?)
            _CurrentStockID = value
            ' Only a value sets HasSpawnCallValue; assigning Nothing afterwards leaves it True.
            ' HasVisibleFilterSpawnCallValue is never set in this class.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
        Get
            Return _CurrentStockID
        End Get
    End Property
    Private _CurrentStockID As Integer? = Nothing

End Class
End Namespace
