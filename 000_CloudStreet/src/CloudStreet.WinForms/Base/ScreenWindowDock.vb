Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

Namespace CloudStreet.WinForms.Base

  ''' <summary>
  ''' The part of the main form that holds the open screens, one tab each; the selected one is the
  ''' active screen. While the other windows are locked (a screen with unsaved changes) the user cannot
  ''' leave the active one.
  ''' </summary>
  Public Class ScreenWindowDock
    Inherits UserControl

    Private ReadOnly _tabs As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly _tabMenu As New ContextMenuStrip()

    Public Sub New()
      Controls.Add(_tabs)
      AddHandler _tabs.Selecting, Sub(s, e) e.Cancel = IsNonActiveWindowsLocked
      AddHandler _tabs.SelectedIndexChanged, Sub(s, e) If Not IsQuiet Then RaiseEvent ActiveWindowChanged(Me, EventArgs.Empty)
      ' A right click on the active screen's tab offers to close it.
      _tabMenu.Items.Add("Close", Nothing, Sub(s, e) RaiseEvent CloseRequested(Me, EventArgs.Empty))
      AddHandler _tabs.MouseUp, Sub(s, e) If e.Button = MouseButtons.Right AndAlso _tabs.SelectedIndex >= 0 AndAlso _tabs.GetTabRect(_tabs.SelectedIndex).Contains(e.Location) Then _tabMenu.Show(_tabs, e.Location)
    End Sub

    ''' <summary>Raised when the user (or a closed screen) makes another window the active one; not for a window just added.</summary>
    Friend Event ActiveWindowChanged As EventHandler

    ''' <summary>Raised when the user asks to close the active screen (Close on its tab's menu).</summary>
    Friend Event CloseRequested As EventHandler

    ''' <summary>While True, a change of the active window raises no ActiveWindowChanged (windows being added or all closed).</summary>
    Friend Property IsQuiet As Boolean

    Friend Property IsNonActiveWindowsLocked As Boolean

    Friend ReadOnly Property ActiveWindow As BaseScreenWindow
      Get
        Return If(_tabs.SelectedTab Is Nothing, Nothing, DirectCast(_tabs.SelectedTab.Controls(0), BaseScreenWindow))
      End Get
    End Property

    Friend ReadOnly Property Windows As List(Of BaseScreenWindow)
      Get
        Return _tabs.TabPages.Cast(Of TabPage).Select(Function(p) DirectCast(p.Controls(0), BaseScreenWindow)).ToList()
      End Get
    End Property

    ''' <summary>Adds a window and makes it the active one.</summary>
    Friend Sub AddWindow(window As BaseScreenWindow)
      Dim page As New TabPage(window.Caption)
      page.Controls.Add(window)
      Dim isLocked = IsNonActiveWindowsLocked
      IsNonActiveWindowsLocked = False
      Dim isQuiet = Me.IsQuiet
      Me.IsQuiet = True
      Try
        _tabs.TabPages.Add(page)
        _tabs.SelectedTab = page
      Finally
        Me.IsQuiet = isQuiet
        IsNonActiveWindowsLocked = isLocked
      End Try
    End Sub

    ''' <summary>
    ''' Removes a window. When it is the active one, its neighbour (the next, else the one before; none for the
    ''' only one) becomes active first: Mono neither shows the tab that takes the removed one's place nor, for the
    ''' last tab, forgets the removed index before it paints.
    ''' </summary>
    Friend Sub RemoveWindow(window As BaseScreenWindow)
      Dim page = TryCast(window.Parent, TabPage)
      If page Is Nothing Then Exit Sub
      Dim isLocked = IsNonActiveWindowsLocked
      IsNonActiveWindowsLocked = False
      Dim index = _tabs.TabPages.IndexOf(page)
      Dim isActive = _tabs.SelectedTab Is page
      Dim isQuiet = Me.IsQuiet
      Me.IsQuiet = True
      Try
        If isActive Then _tabs.SelectedIndex = If(_tabs.TabCount = 1, -1, If(index = _tabs.TabCount - 1, index - 1, index + 1))
        _tabs.TabPages.Remove(page)
      Finally
        Me.IsQuiet = isQuiet
        IsNonActiveWindowsLocked = isLocked
      End Try
      If isActive AndAlso Not isQuiet AndAlso _tabs.TabCount > 0 Then RaiseEvent ActiveWindowChanged(Me, EventArgs.Empty)
    End Sub

    Friend Sub SetCaption(window As BaseScreenWindow)
      Dim page = TryCast(window.Parent, TabPage)
      If page IsNot Nothing Then page.Text = window.Caption
    End Sub

    ''' <summary>The active screen's panel (column, row or layout) with this Id.</summary>
    Public Function GetLayoutPanel(id As String) As LayoutPanel
      Return ActiveWindow?.ScreenPanel.FindPanelById(id)
    End Function

    ''' <summary>The ViewColumn of the active screen whose panel has this Id.</summary>
    Public Function GetColumnByLayoutPanel(id As String) As ViewColumn
      Return GetLayoutPanel(id)?.ViewColumn
    End Function

  End Class

End Namespace
