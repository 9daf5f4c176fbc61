' Sets the shared report colours to white text on black and marks RENNONOR as a live build,
' optionally for web.
Imports System.Drawing
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.Reporting

Public Module CustomSV

    Public Sub InitialiseRENNONOR(Optional ByVal fromWeb As Boolean = False)

        CloudStreet.Reporting.REPORTSV.ReportBackColour = Color.FromArgb(0, 0, 0)
        CloudStreet.Reporting.REPORTSV.ReportForeColour = Color.White

        ' Callers that omit fromWeb get False, so the web flag is set only when explicitly
        ' requested.
        RENNONOR.IsWeb = fromWeb
        RENNONOR.IsLiveBuild = True

    End Sub

End Module
