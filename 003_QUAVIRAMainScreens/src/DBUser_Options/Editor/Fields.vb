Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers

Namespace DBUser_Options.Editor

''' <summary>
''' The signed-in user's own options: how the left menu and the filter panels collapse, and the change log.
''' </summary>
Public Class Fields
    Implements Interfaces.IFields

    ''' <summary>
    ''' The configuration passed to the constructor is stored here; the control properties below are
    ''' what View reads through _cfg.Fields to build the layout.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every control the layout places is created here, before View.CreateScreen runs.
    ''' HeaderPanelUserInfoLabel is not created and stays Nothing, and this screen's View places
    ''' only the title and subtitle in its header.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title's caption is fixed. The subtitle label is created without a caption, so its
        ' text comes from outside this constructor.
        Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White, .Caption = "My Options"}
        Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        Me.MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        ' IsDataAction is set on Save only. Cancel instead gets the Name "CancelButton", and both
        ' buttons opt out of the default tab stop.
        Me.MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}

        ' Each check box is paired with a separate caption label. View.AddRow puts the label in a
        ' 150-wide cell and the 23-high box inside a 29-high row.
        Me.IsAutoCollapseLeftMenuCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsAutoCollapseLeftMenuCheckBox", .Height = 23}
        Me.IsAutoCollapseLeftMenuCheckBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Auto-collapse Left Menu?:"}

        Me.IsAutoCollapseFilterPanelCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsAutoCollapseFilterPanelCheckBox", .Height = 23}
        Me.IsAutoCollapseFilterPanelCheckBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Auto-collapse Filters?:"}

        Me.HasChangeLogCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "HasChangeLogCheckBox", .Height = 23}
        Me.HasChangeLogCheckBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Show Change Log?:"}
    End Sub

    ''' <summary>
    ''' AppScreenID and DBUserID start as Nothing, and nothing in this class assigns them.
    ''' </summary>
    Public Property AppScreenID As Integer? = Nothing

    ''' <summary>
    ''' Only the three header labels implement IFields. The buttons and check boxes are reached
    ''' through the concrete Fields type.
    ''' </summary>
    Public Property HeaderPanelTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton() As WinForms.Controls.Buttons.Button
    Public Property MainCancelButton() As WinForms.Controls.Buttons.Button

    Public Property DBUserID() As Integer? = Nothing

    Public Property IsAutoCollapseLeftMenuCheckBox_Label() As WinForms.Controls.Labels.Label
    Public Property IsAutoCollapseLeftMenuCheckBox() As WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsAutoCollapseFilterPanelCheckBox_Label() As WinForms.Controls.Labels.Label
    Public Property IsAutoCollapseFilterPanelCheckBox() As WinForms.Controls.CheckBoxes.CheckBox

    Public Property HasChangeLogCheckBox_Label() As WinForms.Controls.Labels.Label
    Public Property HasChangeLogCheckBox() As WinForms.Controls.CheckBoxes.CheckBox

End Class

End Namespace
