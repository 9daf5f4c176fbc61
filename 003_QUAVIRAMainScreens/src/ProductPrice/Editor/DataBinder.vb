Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Settings

Namespace ProductPrice.Editor
''' <summary>
''' BINDS ONE PRODUCT PRICE ROW TO THE SCREEN FIELDS AND RUNS ITS LOAD, PRE-SAVE CHECK, SAVE AND
''' DELETE.
''' </summary>
Public Class DataBinder
    Public Property IsDirty As Boolean = False

    Private _cfg As Configuration
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    'FOR LOADING SCREEN DATA (ie: UNDER PARENT FIELD TO HOLD CACHE ITEM)
    Private Sub LoadScreenData()
        With _cfg.Fields
            If Not (.ProductPriceID Is Nothing) Then
                Dim newCacheItem = RENNONOR.DataLayer.ProductPrice.Get(.ProductPriceID) 'GET LATEST FROM DB
                ' A FAILED FETCH AND A FETCH THAT DOES NOT RETURN EXACTLY ONE ROW BOTH THROW, SO
                ' CACHEITEM IS NEVER SET FROM A BAD RESULT.
                If Not newCacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(newCacheItem, False, False)
                If Not newCacheItem.IsSingleRow Then Throw New QUAVIRA.Common.Structures.ScreenDataException(newCacheItem, True, False)
                SCREENDATA.CacheItem = newCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    'FOR UPDATING CONTROLS
    Public Sub RefreshControls()
        With _cfg.Fields
            ' STOPS THE CONTROL WRITES BELOW FROM FIRING CHANGE EVENTS. BOTH BRANCHES MUST TURN IT
            ' BACK OFF.
            WFSV.IsSuppressEvents = True
            Try

            'IF NOT INITIALISED THEN IT IS FRESH DATA, ie: USER DID NOT CANCEL/ABORT OUT TO ADD OR FIND A DIFFERENT RECORD, IF THEY CANCELLED, WE WANT DATA FROM BEFORE IT WITH ID FOR RESTORE
            If Not _cfg.IsInitialised Then 'FIRST PASS (IF NON-INITIALISED, ie: LOAD, IT'S LOAD/RELOAD, SO CLEAR DOWN LIST) (VS ABORT AND SHOWING PREVIOUS POSITION AFTER USER CANCELS OUT WITHOUT ADDING ANYTHING)
                .ClientTypeID = Nothing
                .ProductID = Nothing
                .ProductPriceID = Nothing
                .StockTypeID = Nothing
                .ItemPriceTextBox.Value = Nothing
                .ProductFullName = Nothing
                .ClientTypeNameTextBox.Value = Nothing
                .StockTypeNameTextBox.Value = Nothing
                ' ON FIRST PASS EVERYTHING IS CLEARED, THEN THE ID COMES FROM THE SPAWN
                ' PARAMETERS. ON LATER PASSES THE CURRENT ID IS KEPT, SO THE ROW SHOWN BEFORE A
                ' CANCEL IS RELOADED.
                .ProductPriceID = _cfg.SpawnParameters.ProductPriceID 'SAVE ID FOR SECOND PASS
            End If
            ' MUST RUN AFTER PRODUCTPRICEID IS SET. A NULL ID LEAVES CACHEITEM AS NOTHING, WHICH
            ' IS WHY EVERY CACHEITEM READ BELOW IS GUARDED BY A NON-NULL PRODUCTPRICEID.
            LoadScreenData()

            ' ON ABORT ONLY EVENT SUPPRESSION IS TURNED OFF. THE CONTROLS ARE NOT REFILLED AND
            ' ISDIRTY IS NOT RESET.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
            Else
                If Not (.ProductPriceID Is Nothing) Then .ClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductPrice.Fields.CLIENTTYPEID, True)
                ' SPAWN VALUES ARE USED ONLY ON THE FIRST PASS OF A NEW RECORD. ON LATER PASSES
                ' THE IDS KEEP WHATEVER THEY ALREADY HOLD.
                If .ProductPriceID Is Nothing Then If Not _cfg.IsInitialised Then .ClientTypeID = _cfg.SpawnParameters.ClientTypeID
                If Not (.ProductPriceID Is Nothing) Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductPrice.Fields.PRODUCTID, True)
                If .ProductPriceID Is Nothing Then If Not _cfg.IsInitialised Then .ProductID = _cfg.SpawnParameters.ProductID
                If Not (.ProductPriceID Is Nothing) Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ProductPrice.Fields.STOCKTYPEID, True)
                If .ProductPriceID Is Nothing Then If Not _cfg.IsInitialised Then .StockTypeID = _cfg.SpawnParameters.StockTypeID
                If Not (.ProductPriceID Is Nothing) Then .ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ProductPrice.Fields.ITEMPRICE, True)

                If Not (.ProductPriceID Is Nothing) Then .ProductFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProductPrice.Fields.PRODUCTFULLNAME, True)
                ' A NEW RECORD HAS NO PRICE ROW TO READ NAMES FROM, SO EACH NAME IS LOOKED UP FROM
                ' ITS OWN ID. A NULL ID SKIPS THE LOOKUP AND LEAVES THE NAME EMPTY.
                If .ProductPriceID Is Nothing Then
                    If Not (.ProductID Is Nothing) Then
                        Dim CacheItem = RENNONOR.DataLayer.Product.Get(.ProductID) 'GET LATEST FROM DB
                        .ProductFullName = CacheItem.GetSingleValue(Of String)(Silos.Product.Fields.PRODUCTFULLNAME, True)
                    End If
                End If

                If Not (.ProductPriceID Is Nothing) Then .ClientTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProductPrice.Fields.CLIENTTYPENAME, True)
                If .ProductPriceID Is Nothing Then
                    If Not (.ClientTypeID Is Nothing) Then
                        Dim CacheItem = RENNONOR.DataLayer.ClientType.Get(.ClientTypeID) 'GET LATEST FROM DB
                        .ClientTypeNameTextBox.Value = CacheItem.GetSingleValue(Of String)(Silos.ClientType.Fields.CLIENTTYPENAME, True)
                    End If
                End If

                If Not (.ProductPriceID Is Nothing) Then .StockTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ProductPrice.Fields.STOCKTYPENAME, True)
                If .ProductPriceID Is Nothing Then
                    If Not (.StockTypeID Is Nothing) Then
                        Dim CacheItem = RENNONOR.DataLayer.StockType.Get(False, False, False, .StockTypeID, False, False) 'GET LATEST FROM DB
                        .StockTypeNameTextBox.Value = CacheItem.GetSingleValue(Of String)(Silos.StockType.Fields.STOCKTYPENAME, True)
                    End If
                End If
                WFSV.IsSuppressEvents = False
                ' FILLING THE CONTROLS IS NOT A USER EDIT, SO THE SCREEN STARTS CLEAN.
                Me.IsDirty = False
            End If
            Finally
                WFSV.IsSuppressEvents = False
            End Try
        End With
    End Sub

    'FOR SETTING INITIAL OPTIONS FOR CONTROLS WITH LISTS OF VALUES (ie: INIT ONCE ONLY)
    Public Sub SetControlInitialValues()
    End Sub

    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.ProductFullName
    End Function

    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errorMessage As New List(Of String)
            ' ONLY A PRICE BELOW MINVALUE IS REPORTED HERE, AND AN EMPTY PRICE SKIPS THIS CHECK.
            ' WITH MINVALUE 0, A PRICE OF -1 SHOWS "* ITEM PRICE IS LESS THAN THE MINIMUM VALUE
            ' (0)".
            If .ItemPriceTextBox.Value IsNot Nothing AndAlso .ItemPriceTextBox.Value < .ItemPriceTextBox.MinValue Then errorMessage.Add(String.Format("* Item Price is less than the minimum value ({0})", .ItemPriceTextBox.MinValue))
            If errorMessage.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessage), False)
            ' ALL MESSAGES ARE SHOWN IN ONE BOX, ONE PER LINE. TRUE LETS THE SAVE GO AHEAD.
            Return errorMessage.Count = 0
        End With
    End Function

    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim result = RENNONOR.DataLayer.ProductPrice.Save(.ClientTypeID, .ProductID, .StockTypeID, .ItemPriceTextBox.Value, .ProductPriceID)
            If result.Success Then
                ' THE RETURNED ID IS KEPT SO THAT A LATER SAVE OR DELETE ACTS ON THIS ROW.
                .ProductPriceID = result.ReturnValue
                Me.IsDirty = False
            Else
                ' ONLY NON-VALIDATION FAILURES ARE LOGGED. VALIDATION FAILURES ARE JUST SHOWN TO
                ' THE USER.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' SET ON SUCCESS AND ON FAILURE, SO THE CONFIGURATION ALWAYS HOLDS THE RESULT OF THE
            ' LAST SAVE.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

    Public Function Delete() As Boolean
        'NOTE: DELETE IS PART OF THE MAIN 'ACTION' STRATEGY (AND IS THERE FOR IMMEDIATE DELETE CALLS, NON-FORM RELATED ONES LIKE GRID DELETE, ADD ONE OR DUPLICATE CODE)
        Dim result = RENNONOR.DataLayer.ProductPrice.Delete(_cfg.Fields.ProductPriceID)
        If result.Success Then Return True
        ' SAME RULE AS SAVE: LOG ONLY NON-VALIDATION FAILURES, THEN SHOW THE MESSAGE AND RETURN
        ' FALSE.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        Return False
    End Function

End Class
End Namespace
