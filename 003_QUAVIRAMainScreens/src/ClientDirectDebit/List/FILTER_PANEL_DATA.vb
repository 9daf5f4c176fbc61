Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace ClientDirectDebit.List
  Module FILTER_PANEL_DATA

    ''' <summary>
    ''' This is module-level, so one cached schedule-type item is shared by every caller in the
    ''' process.
    ''' </summary>
    Public Property DirectDebitScheduleTypeID_CACHEITEM As CacheItem

    ''' <summary>
    ''' The cache is checked only when the schedule-type combo box is enabled; otherwise the
    ''' function returns True.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If DirectCast(fields.DirectDebitScheduleTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If DirectDebitScheduleTypeID_CACHEITEM Is Nothing Then Return False
        ' A missing or expired entry is cleared here, so later calls return False until a fresh
        ' item is stored.
        If Not RENNONOR.DataLayer.DirectDebitScheduleType.CacheExists(DirectDebitScheduleTypeID_CACHEITEM.CacheItemID) OrElse DirectDebitScheduleTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          DirectDebitScheduleTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module
End Namespace
