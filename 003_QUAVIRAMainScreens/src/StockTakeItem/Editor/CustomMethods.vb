' Provides the screen's post-initialisation step. When a location is known but no stock location
' is chosen, it preselects that location's default stock location. Problems are returned as error
' results rather than thrown, and Refresh then converts any result with a message into a
' ScreenDataException.
Imports System
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos

Namespace StockTakeItem.Editor
  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

#Region "Variables"
    Private _cfg As Configuration
#End Region

#Region "Constructor"
    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub
#End Region

#Region "Public Interface Methods"
    ''' <summary>
    ''' The location lookup must succeed and return exactly one row. The default ID is read as a
    ''' nullable Int32, so a null column leaves SelectedValue as Nothing.
    ''' </summary>
    Friend Function PostInitialise() As ICustomMethodResult
      With _cfg.Fields

        If (.StockLocationIDComboBox.SelectedValue Is Nothing) AndAlso (.LocationID IsNot Nothing) Then
          Dim LocationResult As CacheItem = RENNONOR.DataLayer.Location.Get(False, False, .LocationID, False)

          If LocationResult.Success = False Then Return New CustomMethodError(LocationResult)
          If LocationResult.IsSingleRow = False Then Return New CustomMethodSingleRowDataError(LocationResult)

          .StockLocationIDComboBox.SelectedValue = LocationResult.Data.Rows(0).Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.Location.Fields.DEFAULTSTOCKLOCATIONID)
        End If

      End With

      Return New CustomMethodSuccess
    End Function

#End Region

  End Class
End Namespace
