Imports CloudStreet.WinForms.Events
Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Menu

  ''' <summary>
  ''' The menu bar along the top of the main form: every section, subsection and option. Choosing an
  ''' option raises MenuItemSelected with its name.
  ''' </summary>
  Public Class TopMenu
    Inherits MenuStrip

    Private ReadOnly _sectionKeys As New Dictionary(Of Keys, ToolStripMenuItem)

    Public Event MenuItemSelected(sender As Object, e As MenuItemSelectedEventArgs)

    Public Sub New()
      ControlPermissions = New ControlPermissions(Me) With {.ApplyAction = Sub(p) Enabled = (p = PermissionType.Enabled)}
    End Sub

    Public ReadOnly Property ControlPermissions As ControlPermissions

    Public Sub Create(menuSections As MenuList(Of MenuSection))
      Items.Clear()
      _sectionKeys.Clear()
      For Each section In menuSections
        ' A caption shows as written: "&" is no mnemonic sign (Mono takes it for one on the bar itself).
        Dim sectionItem As New ToolStripMenuItem(If(section.TopCaption, section.Name).Replace("&", "&&")) With {.Name = section.Name}
        If section.ShortCutKeyMapping <> Keys.None Then _sectionKeys(section.ShortCutKeyMapping Or section.ShortCutKeyModifier) = sectionItem
        For Each subSection In section.MenuSubSections
          Dim subSectionItem As New ToolStripMenuItem(If(subSection.TopCaption, subSection.Name)) With {.Name = subSection.Name}
          AddOptions(subSectionItem, subSection.MenuOptions)
          sectionItem.DropDownItems.Add(subSectionItem)
        Next
        AddOptions(sectionItem, section.MenuOptions)
        Items.Add(sectionItem)
      Next
    End Sub

    ''' <summary>Opens the section whose keys (Alt+G) were pressed; True when one was.</summary>
    Friend Function OpenSection(keyData As Keys) As Boolean
      Dim sectionItem As ToolStripMenuItem = Nothing
      If Not Enabled OrElse Not _sectionKeys.TryGetValue(keyData, sectionItem) Then Return False
      sectionItem.ShowDropDown()
      Return True
    End Function

    Private Sub AddOptions(parent As ToolStripMenuItem, options As MenuList(Of MenuOption))
      For Each menuOption In options
        Dim optionItem As New ToolStripMenuItem(If(menuOption.TopCaption, menuOption.Name)) With {.Name = menuOption.Name}
        If menuOption.ShortCutKeyMapping <> Keys.None Then optionItem.ShortcutKeys = menuOption.ShortCutKeyMapping
        Dim name = menuOption.Name
        AddHandler optionItem.Click, Sub() RaiseEvent MenuItemSelected(Me, New MenuItemSelectedEventArgs(name))
        parent.DropDownItems.Add(optionItem)
      Next
    End Sub

  End Class

End Namespace
