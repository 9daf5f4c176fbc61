' Builds and holds the Event Log editor's controls and the values they show: a header title and
' subtitle, a Close button, and three text boxes with captions for event status, job and event
' details. Each text box and its label share one security group, and the text boxes are designed
' read-only, so the screen shows a record without editing it. EventLogID and TrafficLightID hold
' the current record's ID and colour code, which DataBinder sets and BusinessLogic reads.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces

Namespace EventLog.Editor
Public Class Fields
  Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Constructor"

  Private ReadOnly _cfg As Configuration
  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
#Region "Basic"
    HeaderPanelTitleLabel = New Labels.Label With {
        .Font = StyleHelper.GetFont(14.0F, False, False),
        .ForeColor = System.Drawing.Color.White,
        .Caption = "Event Log"
    }

    HeaderPanelSubTitleLabel = New Labels.Label With {
        .Font = StyleHelper.GetFont(12.0F, False, False),
        .ForeColor = System.Drawing.Color.Yellow
    }

    ' Configuration.IsCancelButtonActive looks for this Name, and the &Close caption gives the
    ' Alt+C key that BusinessLogic.KeyDown also handles.
    MainCancelButton = New Buttons.Button With {
        .Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False
    }

    CompositeEventStatusNameTextBox = New TextBoxes.NonMaskedTextBox With {
        .Name = "CompositeEventStatusNameTextBox",
        .Height = 23
    }
    CompositeEventStatusNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
    ' This is the design-time setting; the permission actually applied comes from the
    ' ApplyPermissionType calls in Configuration and BusinessLogic.
    CompositeEventStatusNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    CompositeEventStatusNameTextBox_Label = New Labels.Label With {
        .Caption = "Event Status:"
    }
    CompositeEventStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

    JobDisplayNameTextBox = New TextBoxes.NonMaskedTextBox With {
        .Name = "JobDisplayNameTextBox",
        .Height = 23
    }
    JobDisplayNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
    JobDisplayNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    JobDisplayNameTextBox_Label = New Labels.Label With {
        .Caption = "Job:"
    }
    JobDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

    ' Only this text box is multi-line.
    NotesTextBox = New TextBoxes.NonMaskedTextBox With {
        .Name = "NotesTextBox",
        .IsMultiLine = True,
        .Height = 23
    }
    NotesTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
    NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    NotesTextBox_Label = New Labels.Label With {
        .Caption = "Event Details:"
    }
    NotesTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
#End Region
#Region "Medium"

#End Region
#Region "Large"

#End Region
  End Sub
#End Region

  Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Integer? = 949
  Public Property MainCancelButton As Buttons.Button
  ''' <summary>
  ''' Nothing means no record, so LoadScreenData fetches nothing and clears the cache.
  ''' </summary>
  Public Property EventLogID As Integer? = Nothing
  ''' <summary>
  ''' Left Nothing when the record has none, so ApplyTrafficLight keeps its default colours.
  ''' </summary>
  Public Property TrafficLightID As Integer? = Nothing
  Public Property CompositeEventStatusNameTextBox_Label As Labels.Label
  Public Property CompositeEventStatusNameTextBox As TextBoxes.NonMaskedTextBox
  Public Property JobDisplayNameTextBox_Label As Labels.Label
  Public Property JobDisplayNameTextBox As TextBoxes.NonMaskedTextBox
  Public Property NotesTextBox_Label As Labels.Label
  Public Property NotesTextBox As TextBoxes.NonMaskedTextBox
End Class
End Namespace
