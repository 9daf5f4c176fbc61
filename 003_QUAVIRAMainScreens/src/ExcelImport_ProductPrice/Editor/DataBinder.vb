' Clears the progress box while the screen is not yet initialised, with events suppressed during
' the write so change handlers do not fire. It then resets IsDirty, which Refresh checks to decide
' whether to rebind.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace ExcelImport_ProductPrice.Editor
Public Class DataBinder
    Public Property IsDirty As Boolean = False
    Private ReadOnly _cfg As Configuration


    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields

            WFSV.IsSuppressEvents = True

            If (_cfg.IsInitialised = False) Then
                .ImportProgressTextBox.Value = Nothing
            End If

            WFSV.IsSuppressEvents = False

            IsDirty = False

        End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

End Class
End Namespace
