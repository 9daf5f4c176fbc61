' DataBinder moves purchase order data between the data layer and the screen fields.
' RefreshControls resets the fields on the first pass and takes the ID from the spawn parameters.
' It then loads the single purchase order row into SCREENDATA and copies each value into Fields,
' with events suppressed. It also looks up the duty-only supplier's name and fills the comm type
' list for that order. Configuration.Refresh decides when RefreshControls runs, using IsDirty,
' IsInitialised and SCREENDATA validity. Main_PreSave gathers validation messages before a save.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace PurchaseOrder_Process.Editor

  Public Class DataBinder

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Each RefreshControls ends by clearing this, and Configuration.Refresh reloads the controls
    ''' whenever it is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    ' Called when screen has data readied
    Public Sub New(configuration As Configuration)

      _cfg = configuration

      IsDirty = False

    End Sub

#End Region

#Region "Initialise Methods"

    ''' <summary>
    ''' Loads the purchase order row into SCREENDATA.CacheItem when the fields hold an ID, and
    ''' clears it otherwise. A failed call throws ScreenDataException(CacheItem). A result with
    ''' other than exactly one row throws with the second argument True. In release builds
    ''' Configuration.Refresh turns these into an abort.
    ''' </summary>
    Private Sub LoadScreenData()
      Dim CacheItem As CacheItem

      With _cfg.Fields

        'Get the Screen Data
        If .PurchaseOrderID.HasValue Then
          CacheItem = RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID)
          If Not CacheItem.Success Then
            Throw New ScreenDataException(CacheItem)
          ElseIf Not CacheItem.IsSingleRow Then
            Throw New ScreenDataException(CacheItem, True)
          End If

          SCREENDATA.CacheItem = CacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With

    End Sub

#End Region

#Region "Refresh Controls"

    Public Sub RefreshControls()

      Dim fields = _cfg.Fields

      ' Suppressing events keeps change handlers from running for loaded values. The Finally
      ' restores them even when a load throws.
      WFSV.IsSuppressEvents = True
      Try

      'ApplyScreenData to the fields of the screen
      With fields
        'The Screen Data

        If Not _cfg.IsInitialised Then

          'Assign any data values from the spawn parameters
          .DutyOnlyPurchaseOrderID = Nothing
          ' The first-pass reset clears every bound field, so no value from a previously shown
          ' purchase order carries into this one.
          .InBondDelivery = False
          .IsCancelled = False
          .IsConfirmed = False
          .IsDraft = False
          .PurchaseOrderID = Nothing
          .PurchaseOrderNoText = Nothing
          .SentDateTime = Nothing
          .StockTypeID = Nothing
          .DutyOnlySupplierID = Nothing
          .SupplierContactEmailTextBox.Value = Nothing
          .IsConfirmCheckBox.IsChecked = False
          .SendPurchaseOrderCheckBox.IsChecked = False
          .CommTypeIDComboBox.SelectedValue = Nothing

          ' Only the first pass takes the ID from the spawn parameters; later refreshes reuse
          ' whatever ID the fields already hold.
          .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
        End If

        LoadScreenData

        ' If the screen has been flagged to abort, the remaining fields are left as they are.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        If .PurchaseOrderID.HasValue Then
          ' Each value is read from the single cached row only when an ID is present. Without an
          ' ID, the Boolean flags fall back to False on the first pass only, and the other fields
          ' keep the Nothing set by the reset.
          .DutyOnlyPurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.DUTYONLYPURCHASEORDERID)
        End If

        If .PurchaseOrderID.HasValue Then
          .InBondDelivery = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.INBONDDELIVERY)
        ElseIf Not _cfg.IsInitialised Then
          .InBondDelivery = False
        End If

        If .PurchaseOrderID.HasValue Then
          .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISCANCELLED)
        ElseIf Not _cfg.IsInitialised Then
          .IsCancelled = False
        End If

        If .PurchaseOrderID.HasValue Then
          .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISCONFIRMED)
        ElseIf Not _cfg.IsInitialised Then
          .IsConfirmed = False
        End If

        If .PurchaseOrderID.HasValue Then
          .IsDraft = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISDRAFT)
        ElseIf Not _cfg.IsInitialised Then
          .IsDraft = False
        End If

        If .PurchaseOrderID.HasValue Then
          .PurchaseOrderNoText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.PURCHASEORDERNOTEXT)
        End If

        If .PurchaseOrderID.HasValue Then
          .SentDateTime = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.PurchaseOrder.Fields.SENTDATETIME)
        End If

        If .PurchaseOrderID.HasValue Then
          .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.STOCKTYPEID)
        End If

        If .PurchaseOrderID.HasValue Then
          .DutyOnlySupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.DUTYONLYSUPPLIERID)
        End If
        ' This runs whether or not an ID exists, so the selector text is cleared whenever
        ' DutyOnlySupplierID is Nothing.
        DutyOnlySupplierIDSelector_SetDisplayValue()

        If .PurchaseOrderID.HasValue Then
          .SupplierContactEmailTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.SUPPLIERCONTACTEMAIL)
        End If

        ' Both checkboxes are unticked only on the first pass, whatever the ID. On later
        ' refreshes, for example with ID 42 and IsInitialised True, they keep the state the user
        ' left.
        If .PurchaseOrderID.HasValue Then
          If Not _cfg.IsInitialised Then
            .IsConfirmCheckBox.IsChecked = False
          End If
        ElseIf Not _cfg.IsInitialised Then
          .IsConfirmCheckBox.IsChecked = False
        End If

        If .PurchaseOrderID.HasValue Then
          If Not _cfg.IsInitialised Then
            .SendPurchaseOrderCheckBox.IsChecked = False
          End If
        ElseIf Not _cfg.IsInitialised Then
          .SendPurchaseOrderCheckBox.IsChecked = False
        End If

        If .PurchaseOrderID.HasValue Then
          ' With an ID, the combobox gets Update dependency permission. It is then filled from
          ' CommType_ByPurchaseOrder, using COMMTYPEID as the value and COMMTYPENAME as the
          ' display text. Without an ID it gets Read permission and is not repopulated.
          .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Update
          SCREENDATA.CommTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CommType_ByPurchaseOrder.Get(.PurchaseOrderID)
          If Not SCREENDATA.CommTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CommTypeIDComboBox_CACHEITEM)
          .CommTypeIDComboBox.Initialize(SCREENDATA.CommTypeIDComboBox_CACHEITEM.Data, Silos.CommType_ByPurchaseOrder.Fields.COMMTYPEID, Silos.CommType_ByPurchaseOrder.Fields.COMMTYPENAME)
        Else
          .CommTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
        End If

        WFSV.IsSuppressEvents = False
        ' Marking the binder clean means the next Refresh skips reloading, unless SCREENDATA
        ' becomes invalid or IsDirty is set again.
        IsDirty = False

      End With
      Finally
        WFSV.IsSuppressEvents = False
      End Try

    End Sub

#End Region

#Region "ControlInitialValues"

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region "DisplaySubRoutine - DutyOnlySupplierIDSelector"

    ''' <summary>
    ''' Shows the name for DutyOnlySupplierID by searching suppliers with that ID and taking the
    ''' first row's SUPPLIERNAME. An empty result or a missing ID clears the selector, and a failed
    ''' search throws ScreenDataException.
    ''' </summary>
    Public Sub DutyOnlySupplierIDSelector_SetDisplayValue()

      With _cfg.Fields

        If .DutyOnlySupplierID.HasValue Then
          Dim CacheItem As CacheItem = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, .DutyOnlySupplierID)
          If Not CacheItem.Success Then Throw New ScreenDataException(CacheItem)
          Dim Table As DataTable = CacheItem.Data
          If GeneralHelpers.IsNotEmpty(Table) Then
            .DutyOnlySupplierIDSelector.Value = Table.Rows(0).Field(Of String)(Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
          Else
            .DutyOnlySupplierIDSelector.Value = Nothing
          End If
        Else
          .DutyOnlySupplierIDSelector.Value = Nothing
        End If
      End With

    End Sub

#End Region

#Region "Screen Sub Title"

    ''' <summary>
    ''' The subtitle is the purchase order number text, which is Nothing when no order with an ID
    ''' has been loaded.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      Return _cfg.Fields.PurchaseOrderNoText

    End Function

#End Region

#Region "Pre Save MainScreenRoutine"

    ''' <summary>
    ''' Returns True only when errorList is empty. Otherwise all collected messages are shown
    ''' together in one OK box, one per line, and False is returned.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim errorList As New List(Of String)


        If errorList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList))
        End If

        Return (errorList.Count = 0)

      End With

    End Function

#End Region


  End Class

End Namespace
