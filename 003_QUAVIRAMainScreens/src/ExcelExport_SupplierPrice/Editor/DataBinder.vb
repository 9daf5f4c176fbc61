Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports System.Windows.Forms.Control
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace ExcelExport_SupplierPrice.Editor

''' <summary>
''' Moves values between Fields and the screen controls, and loads the main tab filters from the
''' spawn parameters.
''' </summary>
Public Class DataBinder

#Region " Declarations "

  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

#End Region

#Region " Constructor "

  Public Sub New(configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region

#Region " Refresh Controls "

  Public Sub RefreshControls()

    With _cfg.Fields

      ' Events stay suppressed so that clearing the value raises no change handling.
      WFSV.IsSuppressEvents = True


      If Not _cfg.IsInitialised Then

        ' The export count is cleared only before the first show. Later refreshes keep the shown
        ' count.
        .ExportProgressTextBox.Value = Nothing


      End If

      WFSV.IsSuppressEvents = False

    End With

    ' Refresh will not reload controls again until something sets IsDirty.
    Me.IsDirty = False

  End Sub

#End Region

#Region " Set Control Initial Values "

  Public Sub SetControlInitialValues()



  End Sub

#End Region

#Region " Refresh Tab Filters "

#Region " Main Tab "

  Public Sub RefreshTabFilters_MainTab()
    Try

      With _cfg.Fields

        If Not _cfg.IsInitialised Then

          ' Filters are reset only before the screen is initialised.
          .Main_SupplierIDFilter = Nothing

          .Main_SupplierQuoteIDFilter = Nothing

          .Main_ProductTypeIDFilter = Nothing

          .Main_ProductIDFilter = Nothing

          .Main_StockTypeIDFilter = Nothing

          .Main_ProducerIDFilter = Nothing

        End If

        'Never pass spawn parameters only into waterfall when table has CurrencyID column - for Currency_Rate
        'Pass the below into waterfall when table has column Supplier_ID
        If _cfg.SpawnParameters.Main_SupplierID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
          ' A spawn value is copied only before the main tab is initialised, and only when it is
          ' not Nothing. Otherwise the filter keeps its cleared value of Nothing.
          .Main_SupplierIDFilter = _cfg.SpawnParameters.Main_SupplierID
        End If

        'Never pass spawn parameters only into waterfall when table has CurrencyID column - for Currency_Rate
        'Pass the below into waterfall when table has column SupplierQuote_ID
        If _cfg.SpawnParameters.Main_SupplierQuoteID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
          .Main_SupplierQuoteIDFilter = _cfg.SpawnParameters.Main_SupplierQuoteID
        End If

        'Never pass spawn parameters only into waterfall when table has CurrencyID column - for Currency_Rate
        'Pass the below into waterfall when table has column ProductType_ID
        If _cfg.SpawnParameters.Main_ProductTypeID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
          .Main_ProductTypeIDFilter = _cfg.SpawnParameters.Main_ProductTypeID
        End If

        'Never pass spawn parameters only into waterfall when table has CurrencyID column - for Currency_Rate
        'Pass the below into waterfall when table has column Product_ID
        If _cfg.SpawnParameters.Main_ProductID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
          .Main_ProductIDFilter = _cfg.SpawnParameters.Main_ProductID
        End If

        'Never pass spawn parameters only into waterfall when table has CurrencyID column - for Currency_Rate
        'Pass the below into waterfall when table has column StockType_ID
        If _cfg.SpawnParameters.Main_StockTypeID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
          .Main_StockTypeIDFilter = _cfg.SpawnParameters.Main_StockTypeID
        End If

        'Never pass spawn parameters only into waterfall when table has CurrencyID column - for Currency_Rate
        'Pass the below into waterfall when table has column Producer_ID
        If _cfg.SpawnParameters.Main_ProducerID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
          .Main_ProducerIDFilter = _cfg.SpawnParameters.Main_ProducerID
        End If

      End With

    Catch sdex As ScreenDataException

      _cfg.SetAbortAndClose(sdex.ErrorType, sdex.Message, Nothing, sdex.ParameterText, sdex.UserErrorMessage, Nothing)

    Catch ex As Exception

      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)

    Finally

      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg, Nothing)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Always True. The With block reads no fields.
  ''' </summary>
  Public Function MainTabFilters_IsValid() As Boolean

    With _cfg.Fields


      Return True

    End With

  End Function

#End Region

#End Region

End Class

End Namespace
