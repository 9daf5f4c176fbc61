' Copies the from-location into the to-location when the from-location selection changes, but only
' for one pick list type, using combo boxes from the shared configuration.
Imports CloudStreet.WinForms.Base

Namespace BondedPickList.Editor
Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Friend Function FromLocationIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' Any other type value leaves the to-location unchanged.
            If .BondedPickListTypeIDComboBox.SelectedValue = 9 Then
                .ToLocationIDComboBox.SelectedValue = .FromLocationIDComboBox.SelectedValue
            End If
        End With

        ' Success is returned whether or not the value was copied.
        Return New QUAVIRA.Common.Structures.CustomMethodSuccess
    End Function
End Class
End Namespace
