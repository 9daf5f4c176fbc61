' Implements ISpawnParameters as a holder of two Boolean flags. Both start False, so a new
' instance reports neither value until a caller sets it.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.FilterPanels

Namespace ProductList.Details

    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Booleans already default to False, and these assignments only make that starting state
        ''' explicit.
        ''' </summary>
        Public Sub New()
            Me.HasSpawnCallValue = False
            Me.HasVisibleFilterSpawnCallValue = False
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
