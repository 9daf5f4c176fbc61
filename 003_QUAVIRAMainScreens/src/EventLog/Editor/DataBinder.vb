' Fills the editor's read-only controls from the event log record named by Fields.EventLogID and
' caches the fetched row in SCREENDATA. Configuration.Refresh calls RefreshControls, which calls
' LoadScreenData; load failures are thrown as ScreenDataException for Refresh to catch and report.
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace EventLog.Editor
Public Class DataBinder

  ''' <summary>
  ''' Cleared after each completed refresh; Configuration.Refresh reloads while it is True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  Private Sub LoadScreenData()
    With _cfg.Fields
      If .EventLogID IsNot Nothing Then
        ' A failed fetch and a result that is not exactly one row throw with different flags, and
        ' SCREENDATA is left unchanged in both cases.
        Dim ci As QUAVIRA.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.EventLog.Get(.EventLogID)
        If Not ci.Success Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(ci, False, False)
        End If
        If Not ci.IsSingleRow Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(ci, True, False)
        End If
        SCREENDATA.CacheItem = ci
      Else
        ' With no ID the cache is dropped and the controls keep their cleared values.
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      ' Events are suppressed while values are set so that control handlers do not react to the
      ' load; the Finally turns them back on even after an exception or an early return.
      WFSV.IsSuppressEvents = True
      Try
      ' On first load every field is cleared before EventLogID is taken from the spawn parameters,
      ' so no value from an earlier record remains.
      If Not _cfg.IsInitialised Then
        'Set values to nothing
        .EventLogID = Nothing
        .TrafficLightID = Nothing
        .CompositeEventStatusNameTextBox.Value = Nothing
        .JobDisplayNameTextBox.Value = Nothing
        .NotesTextBox.Value = Nothing
        'First Load
        .EventLogID = _cfg.SpawnParameters.EventLogID
      End If
      LoadScreenData()
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Return
      End If
      If .EventLogID IsNot Nothing Then
        .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.EventLog.Fields.TRAFFICLIGHTID, True)
      End If
      If .EventLogID IsNot Nothing Then
        .CompositeEventStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.EventLog.Fields.COMPOSITEEVENTSTATUSNAME, True)
      End If
      If .EventLogID IsNot Nothing Then
        .JobDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.EventLog.Fields.JOBDISPLAYNAME, True)
      End If
      If .EventLogID IsNot Nothing Then
        .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.EventLog.Fields.NOTES, True)
      End If
      Finally
      WFSV.IsSuppressEvents = False
      End Try
      ' Not reached when loading throws, so IsDirty then keeps its previous value.
      IsDirty = False
    End With
  End Sub

  Public Sub SetControlInitialValues()

  End Sub

End Class
End Namespace
