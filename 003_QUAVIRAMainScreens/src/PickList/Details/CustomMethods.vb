' Adjusts the pick list detail filters after initialisation by unticking one check box based on
' whether ConfirmedDateTime is set, marking the filter button clicked and returning success.
Imports QUAVIRA.Common

Namespace PickList.Details
Public Class CustomMethods
Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As Structures.ICustomMethodResult

        With _cfg.Fields

            ' Only one of the two check boxes is changed; the other keeps whatever state it
            ' already had.
            If Not .ConfirmedDateTime.HasValue Then
                .IsNotZeroFilterCheckBox.IsChecked = False
            Else 'Actioned
                .HasStockFilterCheckBox.IsChecked = False
            End If

        End With

        'This prevents the error dialog
        _cfg.IsFilterButtonClicked = True

        Return New Structures.CustomMethodSuccess

    End Function

End Class
End Namespace
