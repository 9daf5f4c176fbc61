Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace StockTake.Editor
Public Class DataBinder

    Public Property IsDirty As Boolean = False

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Loads both lists from the data layer and binds them to the combo boxes by ID and name. If
    ''' either load reports failure it throws ScreenDataException, which Configuration.Refresh turns
    ''' into an abort.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(True, False, False, False, False, True, False, False)
            If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM)
            .LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

            SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.StocktakeType.Get()
            If Not SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM)
            .StockTakeTypeIDComboBox.Initialize(SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM.Data, StocktakeType.Fields.STOCKTAKETYPEID, StocktakeType.Fields.STOCKTAKETYPENAME)

            ' Values are reset only on a first load: StocktakeID is cleared (Add), the location
            ' comes from the spawn parameters and no type is chosen.
            If Not _cfg.IsInitialised Then
                .StocktakeID = Nothing
                .LocationIDComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
                .StockTakeTypeIDComboBox.SelectedValue = Nothing
            End If

            Finally
            ' Runs even when a load throws, so suppression never stays on.
            WFSV.IsSuppressEvents = False
            End Try
            ' Reached only when both loads succeed. It clears any dirty flag the combo box
            ' handlers may have set during the programmatic selections above.
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Function Main_PreSave() As Boolean
        Return True
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            ' A Nothing StocktakeID saves a new stocktake. The returned value is stored, so the
            ' form then holds the saved ID and GetState reports Edit.
            Dim procResult = RENNONOR.DataLayer.StockTake.Save(.LocationIDComboBox.SelectedValue, .StocktakeID, .StockTakeTypeIDComboBox.SelectedValue)
            If procResult.Success Then
                .StocktakeID = procResult.ReturnValue
                IsDirty = False
            Else
                ' Every failure shows the user message, but only non-validation failures are
                ' logged.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
            End If
            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
            Return procResult.Success
        End With
    End Function

End Class
End Namespace
