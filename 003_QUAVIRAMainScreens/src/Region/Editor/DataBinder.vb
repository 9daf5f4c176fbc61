' Loads one region row into the editor's fields and writes edits back through
' RENNONOR.DataLayer.Region. RefreshControls drives the load: on first use it clears the fields
' and takes the region ID from the spawn parameters, LoadScreenData puts that row into the shared
' SCREENDATA.CacheItem, and each field is then copied from the cache or, for a new child region,
' from its parent's row. Main_Save and Delete send the field values or ID to the data layer and
' show the error text when the call fails.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports RegionFields = QUAVIRA.Common.DAL.Silos.Region.Fields


Namespace Region.Editor
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Throws rather than returning when the row can't be used; for example, a query that returns
    ''' two rows for the ID passes Success but fails IsSingleRow, so the exception gets True as its
    ''' second argument.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If (.RegionID IsNot Nothing) Then
          Dim item As CacheItem = RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .RegionID, Nothing, Nothing, Nothing, Nothing)
          If Not item.Success Then
            Throw New ScreenDataException(item, False, False)
          End If
          If Not item.IsSingleRow Then
            Throw New ScreenDataException(item, True, False)
          End If
          SCREENDATA.CacheItem = item
        Else
          'Defaults are set in the RefreshControl method.
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Overloads Sub RefreshControls()
      With _cfg.Fields
        ' The flag is raised for the whole refresh and lowered in Finally, so an exception from
        ' LoadScreenData still clears it.
        WFSV.IsSuppressEvents = True
        Try

        ' Only the first refresh clears the fields and takes IDs from the spawn parameters; later
        ' refreshes keep the current RegionID, which Main_Save sets after an insert, so the saved
        ' row is reloaded.
        If Not _cfg.IsInitialised Then
          .ParentRegionID = Nothing

          .RegionID = Nothing
          .RegionCodeTextBox.Value = Nothing
          .RegionNameTextBox.Value = Nothing
          .RegionTypeID = Nothing
          .ParentRegionNameTextBox.Value = Nothing
          .RegionTypeNameTextBox.Value = Nothing

          .RegionID = _cfg.SpawnParameters.RegionID
        End If
        
        LoadScreenData()
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' An existing region takes its parent from the stored row; a new region takes the spawn
        ' parent only on the first refresh and afterwards keeps the ParentRegionID it already
        ' holds.
        If (.RegionID IsNot Nothing) Then .ParentRegionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(RegionFields.PARENTREGIONID, True)
        If (.RegionID Is Nothing AndAlso Not _cfg.IsInitialised) Then .ParentRegionID = _cfg.SpawnParameters.ParentRegionID

        If (.RegionID IsNot Nothing) Then .RegionCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(RegionFields.REGIONCODE, True)

        If (.RegionID IsNot Nothing) Then .RegionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(RegionFields.REGIONNAME, True)

        If (.RegionID IsNot Nothing) Then .RegionTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(RegionFields.REGIONTYPEID, True)
        ' A new region under a parent gets the parent's child region type, name and type name;
        ' each of these lookups calls Get again on the parent ID.
        If (.RegionID Is Nothing AndAlso .ParentRegionID IsNot Nothing) Then
          .RegionTypeID = RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionID, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of Integer?)(RegionFields.CHILDREGIONTYPEID, True)
        End If

        If (.RegionID IsNot Nothing) Then .ParentRegionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(RegionFields.PARENTREGIONNAME, True)
        If (.RegionID Is Nothing AndAlso .ParentRegionID IsNot Nothing) Then .ParentRegionNameTextBox.Value = RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionID, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of String)(RegionFields.REGIONNAME, True)

        If (.RegionID IsNot Nothing) Then .RegionTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(RegionFields.REGIONTYPENAME, True)
        If (.RegionID Is Nothing AndAlso .ParentRegionID IsNot Nothing) Then .RegionTypeNameTextBox.Value = RENNONOR.DataLayer.Region.Get(Nothing, Nothing, .ParentRegionID, Nothing, Nothing, Nothing, Nothing).GetSingleValue(Of String)(RegionFields.CHILDREGIONTYPENAME, True)

        Finally
        WFSV.IsSuppressEvents = False
        End Try

        ' The controls now match the loaded data, so nothing counts as pending.
        IsDirty = False
      End With
    End Sub

    Public Overloads Sub SetControlInitialValues()

    End Sub

    Public Overloads Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errors As New List(Of String)()

        If errors.Any() Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
        End If

        Return Not errors.Any
      End With
    End Function

    Public Overloads Function Main_Save() As Boolean
      With _cfg.Fields
        ' On success the returned value becomes RegionID, so a newly inserted region is treated as
        ' existing by later saves, deletes and refreshes.
        Dim pr As ProcResult = RENNONOR.DataLayer.Region.Save(.ParentRegionID, .RegionCodeTextBox.Value, .RegionID, .RegionNameTextBox.Value, .RegionTypeID)
        If pr.Success Then
          .RegionID = pr.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged; the user sees the message in both cases.
          If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
          MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
        Return pr.Success
      End With
    End Function

    Function Delete() As Boolean
      ' Deletes by the current RegionID only; failure handling matches Main_Save.
      Dim pr As ProcResult = RENNONOR.DataLayer.Region.Delete(_cfg.Fields.RegionID)
      If pr.Success Then
        Return True
      Else
        If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr)
        MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
        Return False
      End If
    End Function
  End Class
End Namespace
