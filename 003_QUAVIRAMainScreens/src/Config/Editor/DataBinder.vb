Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.RadioButtons
Imports CloudStreet.WinForms.Controls.Misc
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports System.ComponentModel
Imports QUAVIRA.Common.Structures

Namespace Config.Editor
''' <summary>
''' Moves values between the SCREENDATA cache and the controls in Fields, checks minimum values
''' before saving and sends the save to the data layer.
''' </summary>
Public Class DataBinder
    Private ReadOnly _cfg As QUAVIRA.Main.Screens.Config.Editor.Configuration

    ''' <summary>
    ''' Cleared after each load and each successful save. While True, Refresh reloads the controls.
    ''' </summary>
    Public Property IsDirty As Boolean = False 'Set to True to indicate that you wish to save changes on the screen & not just close.

#Region " - Constructors - "

    Public Sub New(ByVal configuration As QUAVIRA.Main.Screens.Config.Editor.Configuration)
        Me.IsDirty = False
        Me._cfg = configuration
        ' == Dirty Control ==
        Me.IsDirty = False
    End Sub

#End Region

#Region " - Methods - "

#Region " -- LoadScreenData -- "

    ''' <summary>
    ''' Throws ScreenDataException when the row cannot be read, which Refresh turns into an abort.
    ''' </summary>
    Private Sub LoadScreenData() 'Load the Global Datacache ("SCREENDATA") 

        'Declare Objects here
        Dim Fields As QUAVIRA.Main.Screens.Config.Editor.Fields = Me._cfg.Fields

        ' == Set ScreenData for Editing or Deleteing an EXISTING Record ==

        Dim ConfigItemCacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
        If Fields.ConfigID.HasValue = True Then
            ConfigItemCacheItem = RENNONOR.DataLayer.Config.Get(Fields.ConfigID)
            If Not ConfigItemCacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(ConfigItemCacheItem, False)
            ' Zero rows and more than one row both fail here, so a missing or ambiguous config row
            ' is never bound.
            If ConfigItemCacheItem.IsSingleRow = False Then Throw New QUAVIRA.Common.Structures.ScreenDataException(ConfigItemCacheItem, True) 'Protects against somehow a. not being unique & also when null. Only used where it must be a singlerow.
            SCREENDATA.CacheItem = ConfigItemCacheItem
        Else
            ' With no ConfigID the cache is cleared and the value lines below are skipped. Every
            ' control then stays Nothing, and a save passes ConfigID as Nothing.
            SCREENDATA.CacheItem = Nothing
        End If

    End Sub

#End Region

#Region " -- RefreshControls -- "

    Public Sub RefreshControls()

        'Note that every methods that accesses one of the Global ByVal doesnt store any results here - its all done in the "Main.Screen" Class not in the DataBinder.

        'Declare Objects here
        Dim Fields As QUAVIRA.Main.Screens.Config.Editor.Fields = Me._cfg.Fields

        ' == Initialise == 
        WFSV.IsSuppressEvents = True 'DO NOT TOUCH
        Try
        'Initialise objects here.
        'TIP : ALL fields are initialise from within this method by reading the values in from the _cfg.GetScreenData method.

        'Reset Global Values
        If Me._cfg.IsInitialised = False Then
            ' The reset runs only on the first load. Later refreshes keep ConfigID from the
            ' previous load or save instead of taking it again from SpawnParameters.
            Fields.CompanyName = Nothing
            Fields.ConfigID = Nothing
            Fields.ReportTitle = Nothing
            Fields.BankDetailsTextTextBox.Value = Nothing
            Fields.CompanyFooterTextTextBox.Value = Nothing
            Fields.CriticalStockLevelPercentTextBox.Value = Nothing
            Fields.CurrentDateTimeDateTimePicker.Value = Nothing
            Fields.PurchaseOrderEmailCCTextBox.Value = Nothing
            Fields.RRPMarginTextBox.Value = Nothing
            Fields.SageFromDateDatePicker.Value = Nothing
            Fields.SageToDateDatePicker.Value = Nothing
            Fields.TestEmailAddressTextBox.Value = Nothing
            Fields.WWAgencyBankDetailsTextTextBox.Value = Nothing
            Fields.WWAgencyCompanyFooterTextTextBox.Value = Nothing
            ' Set last, after the reset above, so the spawned ID survives it.
            Fields.ConfigID = Me._cfg.SpawnParameters.ConfigID
        End If

        ' == Load Screen Data ==
        Me.LoadScreenData()

        ' Event suppression must be lifted on this early exit too, or the screen stays with its
        ' change handlers silenced.
        If Me._cfg.IsAbortAndClose = True Then
            WFSV.IsSuppressEvents = False
            Exit Sub
        End If

        'Set the Global DataValues

        If Fields.ConfigID IsNot Nothing Then Fields.CompanyName = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.COMPANYNAME, True)
        ' CompanyName and ReportTitle have no control on this screen. They are held in Fields only
        ' so Main_Save writes them back unchanged.
        If Fields.ConfigID IsNot Nothing Then Fields.ReportTitle = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.REPORTTITLE, True)

        'Dont want to reset the above on undo. but do want the other values reset everytime on undo.
        'Put all other code here which ever value is set.
        'Note that if you initialise here, there is no need to do it if in-Initialise !!!
        If Fields.ConfigID IsNot Nothing Then Fields.BankDetailsTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.BANKDETAILSTEXT, True)
        If Fields.ConfigID IsNot Nothing Then Fields.CompanyFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.COMPANYFOOTERTEXT, True)
        ' Read as Decimal? and Date? so a control can hold Nothing instead of zero or a default
        ' date.
        If Fields.ConfigID IsNot Nothing Then Fields.CriticalStockLevelPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Config.Fields.CRITICALSTOCKLEVELPERCENT, True)
        If Fields.ConfigID IsNot Nothing Then Fields.CurrentDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.Config.Fields.CURRENTDATETIME, True)
        If Fields.ConfigID IsNot Nothing Then Fields.PurchaseOrderEmailCCTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.PURCHASEORDEREMAILCC, True)
        If Fields.ConfigID IsNot Nothing Then Fields.RRPMarginTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Config.Fields.RRPMARGIN, True)
        If Fields.ConfigID IsNot Nothing Then Fields.SageFromDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.Config.Fields.SAGEFROMDATE, True)
        If Fields.ConfigID IsNot Nothing Then Fields.SageToDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.Config.Fields.SAGETODATE, True)
        If Fields.ConfigID IsNot Nothing Then Fields.TestEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.TESTEMAILADDRESS, True)
        If Fields.ConfigID IsNot Nothing Then Fields.WWAgencyBankDetailsTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.WWAGENCYBANKDETAILSTEXT, True)
        If Fields.ConfigID IsNot Nothing Then Fields.WWAgencyCompanyFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Config.Fields.WWAGENCYCOMPANYFOOTERTEXT, True)

        Finally
        WFSV.IsSuppressEvents = False
        End Try
        ' Cleared after the load so the values just read count as the unchanged state.
        Me.IsDirty = False

    End Sub

#End Region

#Region " -- SetControlInitialValues -- "

    ''' <summary>
    ''' Only the three date pickers get an InitialValue. ShowScreen calls this after Refresh, so it
    ''' records the loaded dates.
    ''' </summary>
    Public Sub SetControlInitialValues() 'Must go here.

        With Me._cfg.Fields

            .CurrentDateTimeDateTimePicker.InitialValue = .CurrentDateTimeDateTimePicker.Value
            .SageFromDateDatePicker.InitialValue = .SageFromDateDatePicker.Value
            .SageToDateDatePicker.InitialValue = .SageToDateDatePicker.Value

        End With

    End Sub

#End Region

#Region " -- Main_PreSave -- "

    Public Function Main_PreSave() As Boolean

        'Many of the below don't need saving but it is important that the DataBinder values are the same as those on teh controls so both values are set here from the one Value.

        'Declare Objects here
        Dim Fields As QUAVIRA.Main.Screens.Config.Editor.Fields = Me._cfg.Fields

        Dim ErrorMesages As New List(Of String)

        ' An empty value skips the check. Every failure is collected and shown in one message box
        ' before returning False. For example, with a minimum of 0 and -5 entered, the line reads
        ' "* Critical Stock Level % is less than the minimum value (0)".
        If Fields.CriticalStockLevelPercentTextBox.Value IsNot Nothing AndAlso Fields.CriticalStockLevelPercentTextBox.Value < Fields.CriticalStockLevelPercentTextBox.MinValue Then ErrorMesages.Add(String.Format("* Critical Stock Level % is less than the minimum value ({0})", Fields.CriticalStockLevelPercentTextBox.MinValue))
        If Fields.RRPMarginTextBox.Value IsNot Nothing AndAlso Fields.RRPMarginTextBox.Value < Fields.RRPMarginTextBox.MinValue Then ErrorMesages.Add(String.Format("* RRP Margin is less than the minimum value ({0})", Fields.RRPMarginTextBox.MinValue))
        If ErrorMesages.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, ErrorMesages))

        Return (ErrorMesages.Count = 0)

    End Function

#End Region

#Region " -- Main_Save -- "

    Public Function Main_Save() As Boolean

        'Declare Objects here
        Dim Fields As QUAVIRA.Main.Screens.Config.Editor.Fields = Me._cfg.Fields

        ' == Save == 
        Dim ProcResult As QUAVIRA.Common.DAL.Framework.ProcResult = RENNONOR.DataLayer.Config.Save( _
                                                                                                Fields.BankDetailsTextTextBox.Value, _
                                                                                                Fields.CompanyFooterTextTextBox.Value, _
                                                                                                Fields.CompanyName, _
                                                                                                Fields.ConfigID, _
                                                                                                Fields.CriticalStockLevelPercentTextBox.Value, _
                                                                                                Fields.CurrentDateTimeDateTimePicker.Value, _
                                                                                                Fields.PurchaseOrderEmailCCTextBox.Value, _
                                                                                                Fields.ReportTitle, _
                                                                                                Fields.RRPMarginTextBox.Value, _
                                                                                                Fields.SageFromDateDatePicker.Value, _
                                                                                                Fields.SageToDateDatePicker.Value, _
                                                                                                Fields.TestEmailAddressTextBox.Value, _
                                                                                                Fields.WWAgencyBankDetailsTextTextBox.Value, _
                                                                                                Fields.WWAgencyCompanyFooterTextTextBox.Value)

        If ProcResult.Success Then
            ' Later saves and reloads use the ID returned by this save.
            Fields.ConfigID = ProcResult.ReturnValue
            Me.IsDirty = False
        Else
            ' Only non-validation failures are logged, but the user message is shown for both
            ' kinds.
            If ProcResult.IsNotValidation = True Then MainForm.LogScreenProcResultError(ProcResult)
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage()) 'Code only needs to go here to display the message of error is NOT validation.
        End If
        ' Set after every save, whether it succeeded or failed.
        Me._cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation 'This will always be False if there is no RowVerion in its SP with either Save or Delete.

        Return ProcResult.Success

    End Function

#End Region

#End Region

End Class
End Namespace
