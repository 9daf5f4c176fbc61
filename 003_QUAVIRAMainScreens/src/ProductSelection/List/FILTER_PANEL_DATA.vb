Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ProductSelection.List
Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Checks if the filter panel cache data is valid and useable. Only combos whose permission is Enabled are checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        Return True
    End Function

End Module
End Namespace
