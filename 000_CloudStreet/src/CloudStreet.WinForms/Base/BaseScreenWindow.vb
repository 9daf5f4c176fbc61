Imports CloudStreet.WinForms.Layout.Panels

Namespace CloudStreet.WinForms.Base

  ''' <summary>The window of one screen: its configuration and the ScreenPanel holding its layout.</summary>
  Public Class BaseScreenWindow
    Inherits System.Windows.Forms.Panel

    Public Sub New(configuration As Configuration, layout As LayoutPanel)
      Me.Configuration = configuration
      Dock = DockStyle.Fill
      ScreenPanel = New ScreenPanel(layout)
      Controls.Add(ScreenPanel)
    End Sub

    Public ReadOnly Property Configuration As Configuration
    Public ReadOnly Property ScreenPanel As ScreenPanel

    ''' <summary>The screen's title: its header title, else its ScreenTitle.</summary>
    Friend ReadOnly Property Caption As String
      Get
        Dim title = Configuration.Fields?.HeaderPanelTitleLabel?.Caption
        Return If(String.IsNullOrEmpty(title), Configuration.ScreenTitle, title)
      End Get
    End Property

  End Class

End Namespace
