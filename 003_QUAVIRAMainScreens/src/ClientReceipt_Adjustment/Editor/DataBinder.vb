Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Helpers

Namespace ClientReceipt_Adjustment.Editor
    ''' <summary>
    ''' Moves data between the cached receipt row, the Fields values and the data layer for this
    ''' screen.
    ''' </summary>
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            Me.IsDirty = False
        End Sub


        ''' <summary>
        ''' Cleared after every RefreshControls and after a successful save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Private Sub LoadScreenData()

            With _cfg.Fields

                'Get all the screen data now.
                'In this screen we get all the join and lookup data
                'now so we only do this once; not on every save, and
                'not every time save fails on a concurrency issue.
                If .ClientReceiptID IsNot Nothing Then
                    ' Fetches by ClientReceiptID only. A failed call or a result that is not
                    ' exactly one row throws ScreenDataException, which the caller turns into an
                    ' abort.
                    Dim cacheItem As CacheItem = RENNONOR.DataLayer.ClientReceipt.Get(Nothing, Nothing, Nothing, .ClientReceiptID, Nothing, Nothing, Nothing, False, False)

                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)

                    SCREENDATA.CacheItem = cacheItem
                Else
                    ' A new receipt has no cached row. The later steps check ClientReceiptID
                    ' before reading the cache.
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events stay suppressed while values are set, so the TextChanged and ValueChanged
                ' handlers do not run. Every normal exit must switch them back on.
                WFSV.IsSuppressEvents = True
                Try

                ' First load: all fields are blanked and then ClientReceiptID is taken from the
                ' spawn parameters.
                If Not _cfg.IsInitialised Then
                    'If here then the screen state is IsInitialised=False, a NEW screen configuration.
                    .ClientID = Nothing
                    .ClientReceiptID = Nothing
                    .LocationID = Nothing
                    .PaymentMethodID = Nothing
                    .VoucherNo = Nothing
                    .WooCommerceTransactionID = Nothing
                    .IsPayment = False
                    .SalesOrderID = Nothing

                    .ReceiptAmtTextBox.Value = Nothing
                    .ReceiptDateTimeDateTimePicker.Value = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .LocationNameTextBox.Value = Nothing

                    'If there are spawn parameters then use them to set the control values.
                    .ClientReceiptID = _cfg.SpawnParameters.ClientReceiptID
                End If

                'Get all the data for the screen now.This avoids constant refresh of the same data in a database query.
                'Here we also setup special validation where the data may be needed for validation but not in the match screen.
                'This avoids more data for the initial screen display but will force ClientReceiptID to be supplied as a SpawnParameter
                'and will force the screen to show an error and abort if the id was not supplied as a SpawnParameter.
                LoadScreenData()

                If _cfg.IsAbortAndClose Then
                    ' Events are switched back on before the early exit, or the screen would be
                    ' left with events suppressed.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'Set values.
                If .ClientReceiptID IsNot Nothing Then
                    ' A loaded receipt takes its values from the cached row. A new receipt on
                    ' first load takes ClientID from the spawn parameters and fixed default IDs
                    ' for location and payment method.
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientReceipt.Fields.CLIENTID, True)
                End If

                If .ClientReceiptID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientReceipt.Fields.LOCATIONID, True)
                End If

                If .ClientReceiptID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .LocationID = 3
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .PaymentMethodID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientReceipt.Fields.PAYMENTMETHODID, True)
                End If

                If .ClientReceiptID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .PaymentMethodID = 7
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .VoucherNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.ClientReceipt.Fields.VOUCHERNO, True)
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .WooCommerceTransactionID = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientReceipt.Fields.WOOCOMMERCETRANSACTIONID, True)
                End If

                ' On first load, IsPayment and SalesOrderID are reset whether or not a receipt was
                ' loaded. Later refreshes keep the values they already hold.
                If .ClientReceiptID IsNot Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsPayment = False
                End If

                If .ClientReceiptID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsPayment = False
                End If

                If .ClientReceiptID IsNot Nothing AndAlso Not _cfg.IsInitialised Then
                    .SalesOrderID = Nothing
                End If

                If .ClientReceiptID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .SalesOrderID = Nothing
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .ReceiptAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.ClientReceipt.Fields.RECEIPTAMT, True)
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .ReceiptDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.ClientReceipt.Fields.RECEIPTDATETIME, True)
                End If

                If .ClientReceiptID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    ' On first load, a new receipt is dated with RENNONOR.SysDateTime.
                    .ReceiptDateTimeDateTimePicker.Value = RENNONOR.SysDateTime
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientReceipt.Fields.CLIENTNAME, True)
                ' Without a receipt, the client name is looked up by ClientID. If both IDs are
                ' Nothing, the text box keeps its current value.
                ElseIf .ClientID IsNot Nothing Then
                    .ClientNameTextBox.Value = RENNONOR.DataLayer.Client.Get(.ClientID).GetSingleValue(Of String)(Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
                End If

                If .ClientReceiptID IsNot Nothing Then
                    .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.ClientReceipt.Fields.LOCATIONNAME, True)
                ElseIf .LocationID IsNot Nothing Then
                    .LocationNameTextBox.Value = RENNONOR.DataLayer.Location.Get(False, False, .LocationID, False).GetSingleValue(Of String)(Common.DAL.Silos.Location.Fields.LOCATIONNAME, True)
                End If

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                ' The values just loaded become the clean baseline.
                Me.IsDirty = False
            End With

        End Sub

        Public Sub SetControlInitialValues()
            '  If anything needs to be placed in the DIRTY check list for this screen then add it here.

            With _cfg.Fields
                ' Only the receipt date is recorded as an initial value for the dirty check.
                .ReceiptDateTimeDateTimePicker.InitialValue = .ReceiptDateTimeDateTimePicker.Value

            End With
        End Sub

        Public Function Main_PreSave() As Boolean
            Dim errors As New Generic.List(Of String)

            With _cfg.Fields
                ' An empty amount passes this check. With a minimum of 0.01, an entry of 0 gives
                ' the message ending "(0.01)".
                If .ReceiptAmtTextBox.Value IsNot Nothing AndAlso .ReceiptAmtTextBox.Value < .ReceiptAmtTextBox.MinValue Then errors.Add(String.Format("* Adjustment Amount is less than the minimum value ({0})", .ReceiptAmtTextBox.MinValue))

            End With

            ' All errors are shown together in one box, one per line.
            If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)

            Return errors.Count = 0
        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields
                ' IsPayment must hold a value here, because .Value is read. It is set on first
                ' load.
                Dim procResult As ProcResult = RENNONOR.DataLayer.ClientReceipt.Save(.ClientID, .ClientReceiptID, .IsPayment.Value, .LocationID, .PaymentMethodID, .ReceiptAmtTextBox.Value, .ReceiptDateTimeDateTimePicker.Value, .SalesOrderID, .VoucherNo, .WooCommerceTransactionID)
                If procResult.Success Then
                    ' Keeping the returned ID means the next save passes this receipt's ID.
                    .ClientReceiptID = procResult.ReturnValue
                    IsDirty = False

                Else
                    ' Validation failures are only shown to the user. All other failures are also
                    ' logged.
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)

                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' The row-version flag is copied whether the save succeeded or failed.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success
            End With

        End Function

    End Class
End Namespace
