Namespace CloudStreet.Reporting.Interfaces
    ''' <summary>A report: its file name (without extension) and a fresh layout on every call.</summary>
    Public Interface IReport
        ReadOnly Property DocumentFileName As String
        Function GenerateReport() As Global.CloudStreet.Reporting.Rendering.CloudStreetReport
    End Interface
End Namespace
