' Carries the producer ID that a caller passes when it opens the editor, and
' DataBinder.RefreshControls reads it on the first refresh.
Option Explicit On
Option Strict On

Imports CloudStreet.WinForms.Interfaces

Namespace Producer.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Standard Fields"

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region "Custom Fields"

    Private _producerID As Integer? = Nothing
    Public Property ProducerID As Integer?
        Get
            Return _producerID
        End Get
        Set(value As Integer?)
            _producerID = value
            ' A non-null ID marks HasSpawnCallValue. Assigning Nothing afterwards leaves the flag
            ' unchanged, so once it is True it stays True.
            If value IsNot Nothing Then Me.HasSpawnCallValue = True
        End Set
    End Property

#End Region

End Class
End Namespace
