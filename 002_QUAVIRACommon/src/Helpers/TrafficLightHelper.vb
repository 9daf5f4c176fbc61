Imports System.Drawing
Imports CloudStreet.Reporting.Models

Namespace Helpers
Public Module TrafficLightHelper
  
  ''' <summary>
  ''' Builds one TrafficLight per row from the full table; an empty table gives an empty list, and
  ''' rows are added in the order the data layer returns them.
  ''' </summary>
  Public Function ReportingTrafficLightList() As List(Of TrafficLight)
    ' Passing Nothing loads every traffic light row.
    Dim trafficLightData As DataTable = RENNONOR.DataLayer.TrafficLight.Get(Nothing).Data
    Dim trafficLights As New List(Of TrafficLight)

    For Each row As DataRow In trafficLightData.Rows
      ' The stored hex values are prefixed with "#" before parsing, so a stored "FF0000" becomes
      ' "#FF0000", which ColorTranslator.FromHtml reads as red.
      trafficLights.Add(New TrafficLight() With {
                        .TrafficLightID = row.Field(Of Integer)(DAL.Silos.TrafficLight.Fields.TRAFFICLIGHTID),
                        .BackColour = ColorTranslator.FromHtml($"#{row.Field(Of String)(DAL.Silos.TrafficLight.Fields.BACKCOLORHEX)}"),
                        .ForeColour = ColorTranslator.FromHtml($"#{row.Field(Of String)(DAL.Silos.TrafficLight.Fields.FORECOLORHEX)}")
      })
    Next

    Return trafficLights
  End Function
  
  ''' <summary>
  ''' Reads the background colour for a single traffic light by its ID.
  ''' </summary>
  Public Function TrafficLightBGColour(trafficLightID As Integer) As Color
    Dim trafficLightData As DataTable = RENNONOR.DataLayer.TrafficLight.Get(trafficLightID).Data

    ' No row or duplicate rows both fall back to a default light grey.
    If Not GeneralHelpers.IsSingleRow(trafficLightData) Then
      Return ColorTranslator.FromHtml("#ECECEC")
    End If

    ' Reached only when exactly one row matched, so Rows(0) is that row.
    Return ColorTranslator.FromHtml($"#{trafficLightData.Rows(0).Field(Of String)(DAL.Silos.TrafficLight.Fields.BACKCOLORHEX)}")
  End Function
  
  ''' <summary>
  ''' Works like TrafficLightBGColour but reads the foreground hex field and falls back to a
  ''' different default.
  ''' </summary>
  Public Function TrafficLightFGColour(trafficLightID As Integer) As Color
    Dim trafficLightData As DataTable = RENNONOR.DataLayer.TrafficLight.Get(trafficLightID).Data

    ' When the row is missing or duplicated, the text colour falls back to black.
    If Not GeneralHelpers.IsSingleRow(trafficLightData) Then
      Return Color.Black
    End If

    Return ColorTranslator.FromHtml($"#{trafficLightData.Rows(0).Field(Of String)(DAL.Silos.TrafficLight.Fields.FORECOLORHEX)}")
  End Function

End Module
End Namespace
