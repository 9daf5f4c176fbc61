Namespace CloudStreet.WinForms.Menu

  ''' <summary>What sections, subsections and options of the menus share: a name (the key) and captions.</summary>
  Public MustInherit Class MenuItem
    Public Property Name As String
    ''' <summary>The caption in the top menu ('&amp;' marks the access key).</summary>
    Public Property TopCaption As String
    ''' <summary>The caption in the left menu.</summary>
    Public Property LeftCaption As String
    ''' <summary>True when the item shows only in the top menu.</summary>
    Public Property IsExcludeLeftMenu As Boolean
    Public Property ShortCutKeyMapping As Keys
  End Class

  ''' <summary>Menu items kept in order and found by name.</summary>
  Public Class MenuList(Of T As MenuItem)
    Inherits List(Of T)

    Default Public Overloads ReadOnly Property Item(name As String) As T
      Get
        Return Find(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
      End Get
    End Property
  End Class

  Public Class MenuOption
    Inherits MenuItem
  End Class

  Public Class MenuSubSection
    Inherits MenuItem

    Public ReadOnly Property MenuOptions As New MenuList(Of MenuOption)

    Public Sub AddMenuOption(menuOption As MenuOption)
      MenuOptions.Add(menuOption)
    End Sub
  End Class

  Public Class MenuSection
    Inherits MenuItem

    ''' <summary>With ShortCutKeyMapping, the keys that open the section in the top menu (Alt+G).</summary>
    Public Property ShortCutKeyModifier As Keys
    Public ReadOnly Property MenuSubSections As New MenuList(Of MenuSubSection)
    ''' <summary>Options placed straight in the section (after its subsections).</summary>
    Public ReadOnly Property MenuOptions As New MenuList(Of MenuOption)

    Public Sub AddSubSection(subSection As MenuSubSection)
      MenuSubSections.Add(subSection)
    End Sub

    Public Sub AddMenuOption(menuOption As MenuOption)
      MenuOptions.Add(menuOption)
    End Sub
  End Class

End Namespace
