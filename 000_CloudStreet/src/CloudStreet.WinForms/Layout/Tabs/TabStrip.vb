Imports CloudStreet.WinForms.Layout.Panels

Namespace CloudStreet.WinForms.Layout.Tabs

  ''' <summary>
  ''' The tabs of a screen. TabDock is the control placed in the layout: a header with a button per tab
  ''' over the body of the selected tab. TabChanged is raised when the tab changes (a click, SelectNext/SelectPrevious,
  ''' or SelectTab on a strip placed on its screen), so the screen loads the tab; not while the screen refreshes
  ''' (SuspendDrawing to ResumeDrawing), as that refresh loads the tab it selects.
  ''' </summary>
  Public Class TabStrip

    Private ReadOnly _tabs As List(Of Tab)
    Private ReadOnly _defaultTabName As String
    Private ReadOnly _header As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 30, .WrapContents = False, .Margin = Padding.Empty}
    Private ReadOnly _body As New System.Windows.Forms.Panel With {.Dock = DockStyle.Fill, .Margin = Padding.Empty}
    Private ReadOnly _panels As New Dictionary(Of String, Panel)(StringComparer.OrdinalIgnoreCase)
    Private _selectedTab As String
    Private _configuration As Base.Configuration
    Private _isDrawingSuspended As Boolean

    Public Event TabChanged As EventHandler

    Public Sub New(tabs As List(Of Tab), defaultTabName As String)
      _tabs = tabs
      _defaultTabName = defaultTabName
      TabDock = New System.Windows.Forms.Panel With {.Margin = Padding.Empty}
      TabDock.Controls.Add(_body)
      TabDock.Controls.Add(_header)
      For Each tab In _tabs
        Dim header As New System.Windows.Forms.Button With {.Text = tab.Caption, .AutoSize = True, .Height = 26,
                                                            .FlatStyle = FlatStyle.Flat, .Tag = tab, .Margin = New Padding(0, 2, 2, 0)}
        AddHandler header.Click, AddressOf Header_Click
        AddHandler header.KeyDown, AddressOf Header_KeyDown
        tab.Header = header
        _header.Controls.Add(header)
      Next
      _selectedTab = defaultTabName
      ShowSelectedTab()
    End Sub

    Public Sub New(tabs As IEnumerable(Of Tab), DefaultTabKey As String)
      Me.New(tabs.ToList(), DefaultTabKey)
    End Sub

    Public ReadOnly Property TabDock As Control

    Public ReadOnly Property SelectedTab As String
      Get
        Return _selectedTab
      End Get
    End Property

    Public Sub AddTabToTabDock(listItemText As String, layoutPanel As Panel)
      If _panels.ContainsKey(listItemText) Then _body.Controls.Remove(_panels(listItemText))
      _panels(listItemText) = layoutPanel
      layoutPanel.Dock = DockStyle.Fill
      _body.Controls.Add(layoutPanel)
      ShowSelectedTab()
    End Sub

    ''' <summary>Selects the tab with the given key; a change raises TabChanged once the strip is on its screen and not refreshing.</summary>
    Public Sub SelectTab(listItemText As String)
      If TabDock.Parent IsNot Nothing AndAlso Not _isDrawingSuspended Then
        ChangeTab(listItemText)
        Exit Sub
      End If
      _selectedTab = listItemText
      ShowSelectedTab()
    End Sub

    Public Sub SelectTab(tab As Tab)
      SelectTab(tab.Name)
    End Sub

    ''' <summary>Selects the default tab, or with selectFirstTab the first tab that can be chosen.</summary>
    Public Sub SelectDefaultTab(Optional selectFirstTab As Boolean = False)
      Dim first = _tabs.FirstOrDefault(Function(t) t.IsSelectable)
      SelectTab(If(selectFirstTab AndAlso first IsNot Nothing, first.Name, _defaultTabName))
    End Sub

    Public Sub SetCaption(tabName As String, caption As String)
      Dim tab = FindTab(tabName)
      If tab IsNot Nothing Then tab.Caption = caption
    End Sub

    Public Function IsTabEnabled(tabName As String) As Boolean
      Dim tab = FindTab(tabName)
      Return tab IsNot Nothing AndAlso tab.IsSelectable AndAlso tab.Header.Visible
    End Function

    Public Sub ShowTabNav()
      _header.Visible = True
    End Sub

    ''' <summary>Holds the tabs' layout while a screen refreshes; a second call before ResumeDrawing changes nothing.</summary>
    Public Sub SuspendDrawing()
      If _isDrawingSuspended Then Exit Sub
      _isDrawingSuspended = True
      TabDock.SuspendLayout()
    End Sub

    Public Sub ResumeDrawing()
      If Not _isDrawingSuspended Then Exit Sub
      _isDrawingSuspended = False
      TabDock.ResumeLayout(True)
    End Sub

    ''' <summary>Moves to the next tab that can be chosen (after the last, the first).</summary>
    Public Sub SelectNext()
      MoveSelection(1)
    End Sub

    Public Sub SelectPrevious()
      MoveSelection(-1)
    End Sub

    ''' <summary>Arrow keys on the tab header move through the screen's own SelectNext/SelectPrevious.</summary>
    Public Sub UseCustomKeyHandlers(configuration As Base.Configuration)
      _configuration = configuration
    End Sub

    Private Sub MoveSelection(direction As Integer)
      Dim choosable = _tabs.Where(Function(t) t.IsSelectable AndAlso t.Header.Visible).ToList()
      If choosable.Count = 0 Then Exit Sub
      Dim index = choosable.FindIndex(Function(t) String.Equals(t.Name, _selectedTab, StringComparison.OrdinalIgnoreCase))
      index = (index + direction + choosable.Count) Mod choosable.Count
      ChangeTab(choosable(index).Name)
    End Sub

    Private Sub ChangeTab(tabName As String)
      If String.Equals(tabName, _selectedTab, StringComparison.OrdinalIgnoreCase) Then Exit Sub
      _selectedTab = tabName
      ShowSelectedTab()
      If Not Settings.WFSV.IsSuppressEvents Then RaiseEvent TabChanged(Me, EventArgs.Empty)
    End Sub

    Private Function FindTab(tabName As String) As Tab
      Return _tabs.FirstOrDefault(Function(t) String.Equals(t.Name, tabName, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Sub ShowSelectedTab()
      For Each entry In _panels
        entry.Value.Visible = String.Equals(entry.Key, _selectedTab, StringComparison.OrdinalIgnoreCase)
      Next
      For Each tab In _tabs
        Dim isSelected = String.Equals(tab.Name, _selectedTab, StringComparison.OrdinalIgnoreCase)
        tab.Header.BackColor = If(isSelected, SystemColors.Window, SystemColors.Control)
        tab.Header.Font = New Font(tab.Header.Font, If(isSelected, FontStyle.Bold, FontStyle.Regular))
      Next
    End Sub

    ''' <summary>A value still being typed into a grid is taken first: the screen it turns dirty holds its other tabs back.</summary>
    Private Sub Header_Click(sender As Object, e As EventArgs)
      Dim tab = DirectCast(DirectCast(sender, Control).Tag, Tab)
      If TabDock.FindForm() IsNot Nothing Then CloudStreet.WinForms.Controls.Grids.Grid.CommitEditOfFocusedGrid(TabDock.FindForm())
      If tab.IsSelectable Then ChangeTab(tab.Name)
    End Sub

    Private Sub Header_KeyDown(sender As Object, e As KeyEventArgs)
      If _configuration Is Nothing Then Exit Sub
      If e.KeyCode = Keys.Right Then
        _configuration.SelectNext()
        e.Handled = True
      ElseIf e.KeyCode = Keys.Left Then
        _configuration.SelectPrevious()
        e.Handled = True
      End If
    End Sub

  End Class

End Namespace
