' Stand-in for Telerik UI for WinForms, which no registry serves. It holds only the two types that the
' project's own files use directly; the screen framework (CloudStreet.WinForms) builds on plain WinForms.
Namespace Telerik.WinControls.UI

    ''' <summary>Which side of a grid a column is pinned to.</summary>
    Public Enum PinnedColumnPosition
        Left
        Right
        None
    End Enum

    ''' <summary>A panel that scrolls its contents: here a plain WinForms Panel.</summary>
    Public Class RadScrollablePanel
        Inherits System.Windows.Forms.Panel
    End Class

End Namespace
