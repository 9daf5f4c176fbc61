' Loads the dialog's control values from Configuration's state, and tracks through IsDirty whether
' Refresh must reload them.
Imports QUAVIRA.Main.Screens.ExcelImport_SupplierPrice.Editor

Namespace ExcelImport_SupplierPrice.Editor
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub


    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events are suppressed while values are set, so change handlers do not fire for
            ' programmatic updates.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' The progress box is cleared only before the first show, and later refreshes keep its
            ' value.
            If Not _cfg.IsInitialised Then
                .ImportProgressTextBox.Value = Nothing
            End If

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' Clearing the flag makes later Refresh calls skip the reload until something sets it
            ' again.
            IsDirty = False
        End With
    End Sub


    ''' <summary>
    ''' Empty body; ShowScreen still calls it once per show.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub
End Class
End Namespace
