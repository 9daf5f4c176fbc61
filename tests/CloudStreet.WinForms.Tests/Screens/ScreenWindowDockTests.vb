Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base

''' <summary>The tabs of the open screens: closing the active one shows the screen beside it.</summary>
Public Class ScreenWindowDockTests

  Private Shared Function NewWindow(id As Integer) As BaseScreenWindow
    Dim configuration As New DialogTests.TestConfiguration()
    configuration.Initialise(New DialogTests.TestParameters With {.ChosenID = id})
    Return New BaseScreenWindow(configuration, configuration.GetScreenView())
  End Function

  <Fact>
  Public Sub ClosingTheActiveTabShowsTheTabBesideIt()
    Using form As New Form With {.Size = New Size(800, 600)}
      Dim dock As New ScreenWindowDock With {.Dock = DockStyle.Fill}
      form.Controls.Add(dock)
      form.Show()
      Dim windows = {NewWindow(1), NewWindow(2), NewWindow(3)}
      For Each window In windows
        dock.AddWindow(window)
      Next

      dock.RemoveWindow(windows(2))
      Application.DoEvents()
      Assert.Same(windows(1), dock.ActiveWindow)

      DirectCast(dock.Controls(0), TabControl).SelectedIndex = 0
      dock.RemoveWindow(windows(0))
      Application.DoEvents()
      Assert.Same(windows(1), dock.ActiveWindow)
      Assert.True(windows(1).Parent.Visible)
    End Using
  End Sub

End Class
