' Carries the sales order ID that a caller passes when opening the dispatch editor;
' RefreshControls copies it into Fields.SalesOrderID on first load.
Namespace SalesOrder_Dispatch.Editor
Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    'Hides the CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue functionality, to enable your own customization
    Public Shadows Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    'Hides the CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue functionality, to enable your own customization
    Public Shadows Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Backing store, Nothing until a caller sets the property.
    ''' </summary>
    Private _SalesOrderID As Integer? = Nothing
    Public Property SalesOrderID As Integer?
        Get
            Return _SalesOrderID
        End Get
        Set(value As Integer?)
            _SalesOrderID = value
            ' Only a non-null value raises the flag, and clearing the ID later leaves the flag
            ' True.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
