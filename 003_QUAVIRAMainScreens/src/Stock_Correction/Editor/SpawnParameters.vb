Namespace Stock_Correction.Editor

    Public Class SpawnParameters
        Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Starts False and is raised by the CurrentStockID setter; because the setter is public,
        ''' callers may also set or reset it directly.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Independent of CurrentStockID: no member of this class changes it, so it holds whatever
        ''' a caller assigns.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Nothing means no stock ID has been supplied.
        ''' </summary>
        Private _CurrentStockID As Integer? = Nothing
        ''' <summary>
        ''' Setting a non-null ID flags HasSpawnCallValue. Setting Nothing afterwards does not clear
        ''' the flag.
        ''' </summary>
        Public Property CurrentStockID As Integer?
            Get
                Return _CurrentStockID
            End Get
            Set(ByVal value As Integer?)
                _CurrentStockID = value
                ' Any non-null value counts, so assigning 0 still sets the flag.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
