' Holds the region editor's state in three types. Fields builds the header labels, buttons, text
' boxes and caption labels in its constructor, puts the data buttons, text boxes and their labels
' under the "Geo Tree" security group, and also carries the parent, region and region type IDs,
' which have no control of their own. The SCREENDATA module keeps the single cached query result
' that DataBinder fills and reads, and IsValid tells whether it can still be used. SpawnParameters
' brings the starting region or parent ID into the editor and records whether any was given.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.WinControls
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces


Namespace Region.Editor
  Public Class Fields
    Implements IFields


    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)
      _cfg = configuration

      HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Geo Tree Item"}
      HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
      ' Save and Delete are flagged as data actions and, unlike Close, belong to the security
      ' group.
      MainSaveButton = New Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}
      MainSaveButton.ControlPermissions.SecurityGroup = "Geo Tree"
      MainDeleteButton = New Button With {.IsDataAction = True, .Height = 29, .Caption = "&Delete", .DefaultTabStop = False}
      MainDeleteButton.ControlPermissions.SecurityGroup = "Geo Tree"

      ' Code allows at most 10 characters and is not flagged as required, while Name allows 50 and
      ' is required; both text boxes use the Hidden design permission type.
      RegionCodeTextBox = New NonMaskedTextBox With {.Name = "RegionCodeTextBox", .Height = 23, .MaxLength = 10}
      RegionCodeTextBox.ControlPermissions.SecurityGroup = "Geo Tree"
      RegionCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      RegionCodeTextBox_Label = New Label With {.Caption = "Code:"}
      RegionCodeTextBox_Label.ControlPermissions.SecurityGroup = "Geo Tree"
      RegionNameTextBox = New NonMaskedTextBox With {.Name = "RegionNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
      RegionNameTextBox.ControlPermissions.SecurityGroup = "Geo Tree"
      RegionNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      RegionNameTextBox_Label = New Label With {.Caption = "Name: *"}
      RegionNameTextBox_Label.ControlPermissions.SecurityGroup = "Geo Tree"
      ' Parent and region type names are filled by DataBinder from the stored row or the parent
      ' row and use the ReadOnly design permission type; the type name is still flagged as
      ' required.
      ParentRegionNameTextBox = New NonMaskedTextBox With {.Name = "ParentRegionNameTextBox", .Height = 23}
      ParentRegionNameTextBox.ControlPermissions.SecurityGroup = "Geo Tree"
      ParentRegionNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      ParentRegionNameTextBox_Label = New Label With {.Caption = "Parent:"}
      ParentRegionNameTextBox_Label.ControlPermissions.SecurityGroup = "Geo Tree"
      RegionTypeNameTextBox = New NonMaskedTextBox With {.Name = "RegionTypeNameTextBox", .IsRequired = True, .Height = 23}
      RegionTypeNameTextBox.ControlPermissions.SecurityGroup = "Geo Tree"
      RegionTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      RegionTypeNameTextBox_Label = New Label With {.Caption = "Region Type: *"}
      RegionTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Geo Tree"
    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 275

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' These IDs have no control; DataBinder.RefreshControls fills them and Main_Save sends them to
    ''' the data layer, with RegionID Nothing meaning a region not yet stored.
    ''' </summary>
    Public Property ParentRegionID As Integer? = Nothing
    Public Property RegionID As Integer? = Nothing
    Public Property RegionTypeID As Integer? = Nothing

#Region "UI Fields"

    Public Property RegionCodeTextBox_Label As Label
    Public Property RegionCodeTextBox As NonMaskedTextBox
    Public Property RegionNameTextBox_Label As Label
    Public Property RegionNameTextBox As NonMaskedTextBox
    Public Property ParentRegionNameTextBox_Label As Label
    Public Property ParentRegionNameTextBox As NonMaskedTextBox
    Public Property RegionTypeNameTextBox_Label As Label
    Public Property RegionTypeNameTextBox As NonMaskedTextBox

#End Region

  End Class

  ''' <summary>
  ''' Module members are shared, so every editor in the process reads and replaces the same
  ''' CacheItem.
  ''' </summary>
  Module SCREENDATA
    'Holds the caches of the main queries.
    Public Property CacheItem As Framework.CacheItem

    'Checks if the caches all still exist and if they have expired. If not refresh the screen.
    Public Function IsValid() As Boolean
      ' Example: a cache whose ExpiryDateTime equals Date.Now already counts as expired; it is
      ' dropped, so the next call returns False here without asking the data layer.
      If (CacheItem Is Nothing) Then Return False
      If Not RENNONOR.DataLayer.Region.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

  Public Class SpawnParameters
    Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

    Sub New()
    End Sub

    ''' <summary>
    ''' Set only by the ID setters below.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ParentRegionID As Integer? = Nothing
    Public Property ParentRegionID As Integer?
      Get
        Return _ParentRegionID
      End Get
      Set(value As Integer?)
        _ParentRegionID = value
        ' A non-Nothing ID sets the flag; assigning Nothing later leaves it True, so the flag
        ' records that any ID was ever given.
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property
    Private _RegionID As Integer? = Nothing
    Public Property RegionID As Integer?
      Get
        Return _RegionID
      End Get
      Set(value As Integer?)
        _RegionID = value
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
