' Binds one till reconciliation record to the detail screen's controls and sends the user's edits
' back through the data layer. RefreshControls clears the controls on first use and takes the
' record identifier from the spawn parameters. It then calls LoadScreenData to fetch the row into
' SCREENDATA.CacheItem and copies each column into its control with events suppressed.
' Main_PreSave checks the editable amounts against their minimums, Main_Save sends them with the
' notes and the identifier to the data layer, and Delete removes the record by that identifier.
' The state shared by all of these is the Configuration given to the constructor, whose Fields
' hold both the controls and the current identifier, plus the IsDirty flag.
Imports System.Collections.Generic

Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures


Namespace TillReconciliation.Details


''' <summary>
''' Holds no record data itself: every read and write goes through the Fields of the configuration,
''' so two binders built on the same Configuration see and change the same controls and identifier.
''' </summary>
Public Class DataBinder

#Region " Private Member Variables "

''' <summary>
''' Set once in the constructor; every method reaches the controls, the spawn parameters, the custom
''' methods and the abort and row-version flags through it.
''' </summary>
Private ReadOnly _cfg As Configuration

#End Region  '  Private Member Variables 
#Region " Public Member Variables "

''' <summary>
''' Cleared by the constructor, at the end of a completed RefreshControls and after a successful
''' Main_Save; no code in this class ever sets it to True.
''' </summary>
Public Property IsDirty as Boolean = false

#End Region  '  Public Member Variables 
#Region " Constructor "

Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = false
End Sub

#End Region  ' Constructor 
#Region " Private Methods "

''' <summary>
''' A missing identifier means a new record, so the cache is set to Nothing rather than queried;
''' RefreshControls relies on the identifier checks that follow to avoid reading from that empty
''' cache.
''' </summary>
Private Sub LoadScreenData()
    With _cfg.Fields
        If .TillReconciliationID Is Nothing Then
            SCREENDATA.CacheItem = Nothing
        Else
            ' Fetches the row by the identifier currently held in Fields, so this runs after
            ' RefreshControls has set that identifier from the spawn parameters.
            Dim result As CacheItem = RENNONOR.DataLayer.TillReconciliation.Get(.TillReconciliationID)
            If Not result.Success Then
                ' A failed query and a query that returns other than exactly one row both throw,
                ' with different flag arguments, so the cache is only replaced by a result holding
                ' a single row.
                Throw New ScreenDataException(result, False, False)
            End If
            If Not result.IsSingleRow Then
                Throw New ScreenDataException(result, True, False)
            End If
            SCREENDATA.CacheItem = result
        End If
    End With
End Sub

#End Region  ' Private Methods 
#Region " Public Methods "

''' <summary>
''' Runs in a fixed order: reset on first use, load, abort check, copy each column, then clear
''' IsDirty. An exception from LoadScreenData leaves the controls as they were after the reset and
''' skips the IsDirty reset at the end.
''' </summary>
Public Sub RefreshControls()
    With _cfg.Fields

        ' Suppresses events while controls are filled so that setting values does not run change
        ' handlers; the Finally block restores the flag on every exit, including the early return
        ' and any thrown exception.
        WFSV.IsSuppressEvents = True
        Try

        ' resetting 
        If Not _cfg.IsInitialised Then
            ' Only before the configuration is initialised are all controls blanked and the
            ' identifier replaced. On later refreshes the identifier already in Fields is kept,
            ' for example the one Main_Save stored.
            .SubtitleText = Nothing
            .CardExpectedBalanceTextBox.Value = Nothing
            .CardReceiptsTextBox.Value = Nothing
            .CardsActualBalanceTextBox.Value = Nothing
            .CardsWriteOffTextBox.Value = Nothing
            .CashActualBalanceTextBox.Value = Nothing
            .CashBankedTextBox.Value = Nothing
            .CashExpectedBalanceTextBox.Value = Nothing
            .CashFloatBalanceTextBox.Value = Nothing
            .CashFromSafeTextBox.Value = Nothing
            .CashOpeningBalanceTextBox.Value = Nothing
            .CashReceiptsTextBox.Value = Nothing
            .CashSpentTextBox.Value = Nothing
            .CashToSafeTextBox.Value = Nothing
            .CashWriteOffTextBox.Value = Nothing
            .ChequeReceiptsTextBox.Value = Nothing
            .ChequesActualBalanceTextBox.Value = Nothing
            .ChequesBankedTextBox.Value = Nothing
            .ChequesExpectedBalanceTextBox.Value = Nothing
            .ChequesFloatBalanceTextBox.Value = Nothing
            .ChequesOpeningBalanceTextBox.Value = Nothing
            .ChequesWriteOffTextBox.Value = Nothing
            .NotesTextBox.Value = Nothing
            .SafeFloatBalanceTextBox.Value = Nothing
            .SafeOpeningBalanceTextBox.Value = Nothing
            .ConfirmedByUID = Nothing
            .TillReconciliationID = Nothing
            .AddedDateTimeTextBox.Value = Nothing
            .ConfirmedDateTimeTextBox.Value = Nothing
            .LocationNameTextBox.Value = Nothing
            .PrevDateTimeTextBox.Value = Nothing
            .TotalReceiptsTextBox.Value = Nothing
            .TotalSalesTextBox.Value = Nothing
            .VouchersRedeemedTextBox.Value = Nothing
            .VouchersSoldTextBox.Value = Nothing
            
            ' Uses the identifier the screen was opened with; Nothing here makes the screen work
            ' on a new record.
            .TillReconciliationID = _cfg.SpawnParameters.TillReconciliationID
        End If

        ' Must follow the reset, because the query uses the identifier set just above.
        LoadScreenData()

        ' When the configuration asks to abort, the method returns before any control is filled
        ' and before IsDirty is cleared.
        If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Return
        End If

        ' Every read below is guarded by the identifier check because for a new record the cache
        ' is Nothing; each column is read as a nullable type so that empty database values come
        ' through as Nothing.
        If .TillReconciliationID IsNot Nothing Then
            .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TillReconciliation.Fields.SUBTITLETEXT, True)
        End If
        If .TillReconciliationID IsNot Nothing Then .CardExpectedBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CARDEXPECTEDBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .CardReceiptsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CARDRECEIPTS, True)
        If .TillReconciliationID IsNot Nothing Then .CardsActualBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CARDSACTUALBALANCE, True)
        ' For a new record the amounts are not loaded. If an amount box already holds a value,
        ' CalculateCashBalances is run for that box and any message it returns is shown. For
        ' example, with no identifier and 50 in CashBankedTextBox, the call at 137 receives
        ' CashBankedTextBox; the eight boxes treated this way are exactly the amounts Main_Save
        ' sends.
        If .TillReconciliationID Is Nothing Then
            If .CardsActualBalanceTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.CardsActualBalanceTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        ' Columns without a following recalculation block are display-only values that Main_Save
        ' never sends back.
        If .TillReconciliationID IsNot Nothing Then .CardsWriteOffTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CARDSWRITEOFF, True)
        If .TillReconciliationID IsNot Nothing Then .CashActualBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHACTUALBALANCE, True)
        If .TillReconciliationID Is Nothing Then
            If .CashActualBalanceTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.CashActualBalanceTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        If .TillReconciliationID IsNot Nothing Then .CashBankedTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHBANKED, True)
        If .TillReconciliationID Is Nothing Then
            If .CashBankedTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.CashBankedTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        If .TillReconciliationID IsNot Nothing Then .CashExpectedBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHEXPECTEDBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .CashFloatBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHFLOATBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .CashFromSafeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHFROMSAFE, True)
        If .TillReconciliationID Is Nothing Then
            If .CashFromSafeTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.CashFromSafeTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        If .TillReconciliationID IsNot Nothing Then .CashOpeningBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHOPENINGBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .CashReceiptsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHRECEIPTS, True)
        If .TillReconciliationID IsNot Nothing Then .CashSpentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHSPENT, True)
        If .TillReconciliationID Is Nothing Then
            If .CashSpentTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.CashSpentTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        If .TillReconciliationID IsNot Nothing Then .CashToSafeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHTOSAFE, True)
        If .TillReconciliationID Is Nothing Then
            If .CashToSafeTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.CashToSafeTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        If .TillReconciliationID IsNot Nothing Then .CashWriteOffTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CASHWRITEOFF, True)
        If .TillReconciliationID IsNot Nothing Then .ChequeReceiptsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CHEQUERECEIPTS, True)
        If .TillReconciliationID IsNot Nothing Then .ChequesActualBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CHEQUESACTUALBALANCE, True)
        If .TillReconciliationID Is Nothing Then
            If .ChequesActualBalanceTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.ChequesActualBalanceTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        If .TillReconciliationID IsNot Nothing Then .ChequesBankedTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CHEQUESBANKED, True)
        If .TillReconciliationID Is Nothing Then
            If .ChequesBankedTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.CalculateCashBalances(.ChequesBankedTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
        End If

        If .TillReconciliationID IsNot Nothing Then .ChequesExpectedBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CHEQUESEXPECTEDBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .ChequesFloatBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CHEQUESFLOATBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .ChequesOpeningBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CHEQUESOPENINGBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .ChequesWriteOffTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.CHEQUESWRITEOFF, True)
        If .TillReconciliationID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TillReconciliation.Fields.NOTES, True)
        If .TillReconciliationID IsNot Nothing Then .SafeFloatBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.SAFEFLOATBALANCE, True)
        If .TillReconciliationID IsNot Nothing Then .SafeOpeningBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.SAFEOPENINGBALANCE, True)

        ' Hidden Fields 
        If .TillReconciliationID IsNot Nothing Then .ConfirmedByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.TillReconciliation.Fields.CONFIRMEDBYUID, True)

        ' Label Fields 
        If .TillReconciliationID IsNot Nothing Then .AddedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TillReconciliation.Fields.ADDEDDATETIME, True)
        If .TillReconciliationID IsNot Nothing Then .ConfirmedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.TillReconciliation.Fields.CONFIRMEDDATETIME, True)
        If .TillReconciliationID IsNot Nothing Then .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.TillReconciliation.Fields.LOCATIONNAME, True)
        If .TillReconciliationID IsNot Nothing Then .PrevDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.TillReconciliation.Fields.PREVDATETIME, True)
        If .TillReconciliationID IsNot Nothing Then .TotalReceiptsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.TOTALRECEIPTS, True)
        If .TillReconciliationID IsNot Nothing Then .TotalSalesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.TOTALSALES, True)
        If .TillReconciliationID IsNot Nothing Then .VouchersRedeemedTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.VOUCHERSREDEEMED, True)
        If .TillReconciliationID IsNot Nothing Then .VouchersSoldTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.TillReconciliation.Fields.VOUCHERSSOLD, True)

        Finally
        ' Reached on normal completion, the abort return and exceptions alike.
        WFSV.IsSuppressEvents = False
        End Try
        ' Lies after the Try block, so only a refresh that runs to the end marks the screen as
        ' unchanged.
        IsDirty = False
    End With
End Sub


Public Sub SetControlInitialValues()
End Sub


''' <summary>
''' Returns the subtitle set by RefreshControls: the stored subtitle for an existing record, Nothing
''' for a new one after the first reset.
''' </summary>
Public Function GetScreenSubTitle() As String
    With _cfg.Fields
        Return .SubtitleText
    End With
End Function

#Region " Validation "

''' <summary>
''' Builds one message per amount box that has a value below that box's MinValue; empty boxes are
''' skipped. For example, with MinValue 0 and CashSpentTextBox holding -5, one line is added and the
''' method returns False.
''' </summary>
Public Function Main_PreSave() As Boolean
    Dim errorMessages As New List(Of String)

    With _cfg.Fields
        If .CardsActualBalanceTextBox.Value IsNot Nothing AndAlso .CardsActualBalanceTextBox.Value < .CardsActualBalanceTextBox.MinValue Then errorMessages.Add(String.Format("*  is less than the minimum value ({0})", .CardsActualBalanceTextBox.MinValue))
        If .CashActualBalanceTextBox.Value IsNot Nothing AndAlso .CashActualBalanceTextBox.Value < .CashActualBalanceTextBox.MinValue Then errorMessages.Add(String.Format("* Actual Closing Balance is less than the minimum value ({0})", .CashActualBalanceTextBox.MinValue))
        If .CashBankedTextBox.Value IsNot Nothing AndAlso .CashBankedTextBox.Value < .CashBankedTextBox.MinValue Then errorMessages.Add(String.Format("* Cash / Cheques To Bank is less than the minimum value ({0})", .CashBankedTextBox.MinValue))
        If .CashFromSafeTextBox.Value IsNot Nothing AndAlso .CashFromSafeTextBox.Value < .CashFromSafeTextBox.MinValue Then errorMessages.Add(String.Format("* Cash from Safe to Till is less than the minimum value ({0})", .CashFromSafeTextBox.MinValue))
        If .CashSpentTextBox.Value IsNot Nothing AndAlso .CashSpentTextBox.Value < .CashSpentTextBox.MinValue Then errorMessages.Add(String.Format("* To Petty Cash From Till is less than the minimum value ({0})", .CashSpentTextBox.MinValue))
        If .CashToSafeTextBox.Value IsNot Nothing AndAlso .CashToSafeTextBox.Value < .CashToSafeTextBox.MinValue Then errorMessages.Add(String.Format("* Cash To Safe from Till is less than the minimum value ({0})", .CashToSafeTextBox.MinValue))
        If .ChequesActualBalanceTextBox.Value IsNot Nothing AndAlso .ChequesActualBalanceTextBox.Value < .ChequesActualBalanceTextBox.MinValue Then errorMessages.Add(String.Format("*  is less than the minimum value ({0})", .ChequesActualBalanceTextBox.MinValue))
        If .ChequesBankedTextBox.Value IsNot Nothing AndAlso .ChequesBankedTextBox.Value < .ChequesBankedTextBox.MinValue Then errorMessages.Add(String.Format("*  is less than the minimum value ({0})", .ChequesBankedTextBox.MinValue))
    End With
    ' All failures are joined with line breaks into a single dialog instead of one dialog per
    ' field.
    If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
    ' True only when no box broke its minimum.
    Return errorMessages.Count = 0
End Function

''' <summary>
''' Sends the eight editable amounts, the notes and the current identifier in one call. The
''' identifier is Nothing for a record that has not yet been saved.
''' </summary>
Public Function Main_Save() As Boolean
    With _cfg.Fields
        ' Notes is passed through CStr because the other arguments are the boxes' values as they
        ' stand.
        Dim result As ProcResult = RENNONOR.DataLayer.TillReconciliation.Save(.CardsActualBalanceTextBox.Value, .CashActualBalanceTextBox.Value, .CashBankedTextBox.Value, .CashFromSafeTextBox.Value, .CashSpentTextBox.Value, .CashToSafeTextBox.Value, .ChequesActualBalanceTextBox.Value, .ChequesBankedTextBox.Value, CStr(.NotesTextBox.Value), .TillReconciliationID)
        If result.Success Then
            ' Stores the identifier returned by the data layer, so later refreshes and Delete work
            ' on the saved record.
            .TillReconciliationID = result.ReturnValue
            IsDirty = false
        Else
            ' Only failures marked as not being validation failures are logged, with this method's
            ' name; the user sees the error message for every failure.
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\TillReconciliation\TillReconciliation.Details\DataBinder.vb", "Main_Save")
            MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Copied whether the save succeeded or not, so the configuration always reflects the
        ' latest attempt.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
    End With
End Function


''' <summary>
''' Deletes by the identifier held in Fields and reports the outcome as a Boolean. On success it
''' leaves the identifier and IsDirty unchanged, so the caller decides what the screen does next.
''' </summary>
Public Function Delete() As Boolean
    With _cfg.Fields
        Dim result As ProcResult = RENNONOR.DataLayer.TillReconciliation.Delete(.TillReconciliationID)
        If result.Success Then
            Return True
        Else
            ' Follows the same logging and message rules as Main_Save, using this method's name.
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\TillReconciliation\TillReconciliation.Details\DataBinder.vb", "Delete")
            MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End With
End Function

#End Region  ' Validation 
#End Region  ' Public Methods 

End Class

End Namespace
