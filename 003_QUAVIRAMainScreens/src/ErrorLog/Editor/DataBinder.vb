Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace ErrorLog.Editor
''' <summary>
''' Fills the read-only text boxes from the one error log row fetched by ErrorLogID. It also holds
''' IsDirty, which Configuration.Refresh reads to decide whether to reload.
''' </summary>
Public Class DataBinder

  ''' <summary>
  ''' While this is True, Refresh reloads even if the cached row is still valid.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Private ReadOnly _cfg As Configuration

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  ''' <summary>
  ''' Throws ScreenDataException when the fetch fails or does not return a single row. With no
  ''' ErrorLogID, the cache is cleared and nothing is fetched.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .ErrorLogID IsNot Nothing Then
        ' The returned CacheItem reports both whether the fetch succeeded and whether it holds
        ' exactly one row.
        Dim ci As QUAVIRA.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.ErrorLog.Get(ErrorLogID:=.ErrorLogID)
        If Not ci.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(ci, False, False)
        ' A failed fetch and a row count other than one raise the same exception type. The two
        ' throws differ only in the second argument.
        If Not ci.IsSingleRow Then Throw New QUAVIRA.Common.Structures.ScreenDataException(ci, True, False)
        SCREENDATA.CacheItem = ci
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True
      Try
      ' Only the first load, before ShowScreen sets IsInitialised, blanks the boxes and copies
      ' ErrorLogID from SpawnParameters. Later refreshes keep the current ID.
      If Not _cfg.IsInitialised Then
        .ErrorTypeNameTextBox.Value = Nothing
        .ErrorNoTextBox.Value = Nothing
        .AddedDateTimeTextBox.Value = Nothing
        .EventNameTextBox.Value = Nothing
        .UserNameTextBox.Value = Nothing
        .WebUserNameTextBox.Value = Nothing
        .VersionTextBox.Value = Nothing
        .ErrorTextTextBox.Value = Nothing
        .ParameterTextTextBox.Value = Nothing
        .ErrorLogID = _cfg.SpawnParameters.ErrorLogID
      End If
      LoadScreenData()
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Return
      End If
      ' With no ErrorLogID, LoadScreenData stored no row and the boxes keep what they held, which
      ' is blank on the first load.
      If .ErrorLogID IsNot Nothing Then
        Dim ci = SCREENDATA.CacheItem
        .ErrorTypeNameTextBox.Value = ci.GetSingleValue(Of String)("ERRORTYPENAME", True)
        .EventNameTextBox.Value = ci.GetSingleValue(Of String)("EVENTNAME", True)
        .UserNameTextBox.Value = ci.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.USERNAME, True)
        .WebUserNameTextBox.Value = ci.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.WEBUSERNAME, True)
        .ErrorTextTextBox.Value = ci.GetSingleValue(Of String)("ERRORTEXT", True)
        .ParameterTextTextBox.Value = ci.GetSingleValue(Of String)("PARAMETERTEXT", True)
        ' String.Format writes a null number as an empty string, so a missing ERRORNO shows blank
        ' instead of failing.
        .ErrorNoTextBox.Value = String.Format("{0}", ci.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.ERRORNO, True))
        ' The date is shown day first, then month, on a 24-hour clock. A null value gives an empty
        ' string.
        .AddedDateTimeTextBox.Value = String.Format("{0:dd/MM/yyyy HH:mm:ss}", ci.GetSingleValue(Of Date?)("ADDEDDATETIME", True))
        ' Major and minor are joined with a dot, so 3 and 12 give 3.12. A null part prints as
        ' empty, so a missing minor gives 3 followed by a bare dot.
        .VersionTextBox.Value = String.Format("{0}.{1}", ci.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.MAJORVERSION, True), ci.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.MINORVERSION, True))
      End If
      Finally
      ' This runs even when LoadScreenData throws, so events are turned back on. The exception
      ' still reaches Refresh, which sets abort.
      WFSV.IsSuppressEvents = False
      End Try
      ' This sits after the Try block, so it is skipped when an exception escapes and IsDirty
      ' keeps its old value.
      IsDirty = False
    End With
  End Sub

  ''' <summary>
  ''' ShowScreen calls this after the first Refresh. It has no body, so it changes nothing.
  ''' </summary>
  Public Sub SetControlInitialValues()

  End Sub

End Class
End Namespace
