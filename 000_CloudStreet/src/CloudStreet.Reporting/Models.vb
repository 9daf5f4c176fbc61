Imports System.Drawing
Imports CloudStreet.Reporting.Constants

Namespace CloudStreet.Reporting.Models
    ''' <summary>Page header of a printed report: logo, title, subtitle, address (left) and contact (right) blocks.
    ''' "Page x of y" is added by the renderer.</summary>
    Public Class HeaderProperties
        Public Property Logo As Image
        Public Property LogoScaleFactor As Decimal
        Public Property TitleText As String
        Public Property TitleFontSize As Double?
        Public Property SubTitleText As String
        Public Property SubTitleFontSize As Double?
        Public Property LeftText As String
        Public Property LeftFontSize As Double?
        Public Property LeftColumnWidth As Integer?
        Public Property RightText As String
        Public Property RightFontSize As Double?
        Public Property HideSeparatorLine As Boolean
    End Class

    ''' <summary>Page footer: the run date/time and the company footer text.</summary>
    Public Class FooterProperties
        Public Property RunDateTime As Date
        Public Property FooterText As String
    End Class

    Public Class NumericalAxisDef
        Public Property Label As String
        Public Property LabelPlacement As GraphAxisLabelPlacement
    End Class

    Public Class CategoricalAxisDef
        Public Property Label As String
        Public Property Value As String
        Public Property LabelPlacement As GraphAxisLabelPlacement
        Public Property LabelAngle As Integer
    End Class

    Public Class TrafficLight
        Public Property TrafficLightID As Integer
        Public Property BackColour As Color
        Public Property ForeColour As Color
    End Class
End Namespace

Namespace CloudStreet.Reporting
    ''' <summary>Process-wide report settings, set once by the program at start.
    ''' A class (not a Module) so that "Imports CloudStreet.Reporting" does not promote these members.</summary>
    Public NotInheritable Class REPORTSV
        Private Sub New()
        End Sub
        ''' <summary>Shading of grid headings and shaded list items.</summary>
        Public Shared Property ReportBackColour As Color = Color.Black
        Public Shared Property ReportForeColour As Color = Color.White
        ''' <summary>Called around report generation (ReportHelper).</summary>
        Public Shared Property ShowHourGlass As Action
        Public Shared Property HideHourGlass As Action
        Public Shared Property TrafficLightBGColour As Func(Of Integer, Color)
        Public Shared Property TrafficLightFGColour As Func(Of Integer, Color)
        Public Shared Property TrafficLightList As Func(Of List(Of Models.TrafficLight))
    End Class
End Namespace
