Imports CloudStreet.WinForms.Events
Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Menu

  ''' <summary>
  ''' The menu down the left of the main form: a tree of sections, subsections and options (those not
  ''' excluded from it). Choosing an option raises MenuItemSelected with its name.
  ''' </summary>
  Public Class LeftMenu
    Inherits UserControl

    ''' <summary>
    ''' HideSelection off keeps the chosen option highlighted after focus leaves the tree, and
    ''' FullRowSelect lets a click anywhere on a row pick it.
    ''' </summary>
    Private ReadOnly _tree As New TreeView With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None, .HideSelection = False,
                                                 .ShowLines = False, .FullRowSelect = True, .ItemHeight = 22}

    Public Event MenuItemSelected(sender As Object, e As MenuItemSelectedEventArgs)

    Public Sub New()
      ' A permission never hides the menu; any level other than Enabled only disables the tree,
      ' and the UserControl itself stays as it is.
      ControlPermissions = New ControlPermissions(Me) With {.ApplyAction = Sub(p) _tree.Enabled = (p = PermissionType.Enabled)}
      Controls.Add(_tree)
      ' Clicking a node and pressing Enter on the selected node both go through Choose, so both
      ' follow the same rule about which nodes raise the event.
      AddHandler _tree.NodeMouseClick, Sub(s, e) Choose(e.Node)
      AddHandler _tree.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then Choose(_tree.SelectedNode)
    End Sub

    Public ReadOnly Property ControlPermissions As ControlPermissions

    ''' <summary>
    ''' Rebuilds the tree from scratch. Each node is keyed by its item's Name so SetMenuOptionCount
    ''' can find it later. A section's subsections come before its own options.
    ''' </summary>
    Public Sub Create(menuSections As MenuList(Of MenuSection))
      _tree.BeginUpdate()
      _tree.Nodes.Clear()
      For Each section In menuSections.Where(Function(x) Not x.IsExcludeLeftMenu)
        Dim sectionNode = _tree.Nodes.Add(section.Name, If(section.LeftCaption, section.Name))
        For Each subSection In section.MenuSubSections.Where(Function(x) Not x.IsExcludeLeftMenu)
          Dim subSectionNode = sectionNode.Nodes.Add(subSection.Name, If(subSection.LeftCaption, subSection.Name))
          AddOptions(subSectionNode, subSection.MenuOptions)
        Next
        AddOptions(sectionNode, section.MenuOptions)
      Next
      _tree.EndUpdate()
    End Sub

    ''' <summary>Shows a count after an option's caption ("Actions (3)"); Nothing or 0 shows none.</summary>
    Public Sub SetMenuOptionCount(sectionName As String, optionName As String, count As Integer?)
      ' Only top-level section nodes are looked up by key. Find then searches that section's whole
      ' subtree, so an option inside a subsection is reached as well.
      If Not _tree.Nodes.ContainsKey(sectionName) Then Exit Sub
      For Each node In _tree.Nodes(sectionName).Nodes.Find(optionName, True)
        Dim caption = DirectCast(node.Tag, MenuOption).LeftCaption
        ' The text is rebuilt from LeftCaption each time, so counts never stack: a count of 3
        ' gives "Actions (3)", and a later Nothing or 0 restores plain "Actions".
        node.Text = If(count.GetValueOrDefault() > 0, $"{caption} ({count.Value})", caption)
      Next
    End Sub

    ''' <summary>Folds every section away.</summary>
    Friend Sub Collapse()
      _tree.CollapseAll()
    End Sub

    Private Sub AddOptions(parent As TreeNode, options As MenuList(Of MenuOption))
      ' Options flagged IsExcludeLeftMenu appear only in the top menu.
      For Each menuOption In options.Where(Function(x) Not x.IsExcludeLeftMenu)
        ' Only option nodes carry a Tag, and it holds their MenuOption. Choose and
        ' SetMenuOptionCount rely on this to tell options from sections.
        parent.Nodes.Add(menuOption.Name, If(menuOption.LeftCaption, menuOption.Name)).Tag = menuOption
      Next
    End Sub

    Private Sub Choose(node As TreeNode)
      ' Section and subsection nodes have no Tag, so clicking them raises nothing.
      If node Is Nothing OrElse node.Tag Is Nothing Then Exit Sub
      RaiseEvent MenuItemSelected(Me, New MenuItemSelectedEventArgs(DirectCast(node.Tag, MenuOption).Name))
    End Sub

  End Class

End Namespace
