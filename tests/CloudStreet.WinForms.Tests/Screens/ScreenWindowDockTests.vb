Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security

''' <summary>The tabs of the open screens: closing the active one shows the screen beside it; Ctrl+F4 closes it.</summary>
Public Class ScreenWindowDockTests

  ''' <summary>
  ''' Builds a separate screen for each ID by giving the dialog tests' configuration its own chosen
  ''' ID. The view is taken only after Initialise has run with those parameters.
  ''' </summary>
  Private Shared Function NewWindow(id As Integer) As BaseScreenWindow
    Dim configuration As New DialogTests.TestConfiguration()
    configuration.Initialise(New DialogTests.TestParameters With {.ChosenID = id})
    Return New BaseScreenWindow(configuration, configuration.GetScreenView())
  End Function

  <Fact>
  Public Sub ClosingTheActiveTabShowsTheTabBesideIt()
    ' The dock sits in a form that is shown, so tab selection and visibility react as they do on
    ' screen. Application.DoEvents after each removal lets queued window messages run before
    ' ActiveWindow is read.
    Using form As New Form With {.Size = New Size(800, 600)}
      Dim dock As New ScreenWindowDock With {.Dock = DockStyle.Fill}
      form.Controls.Add(dock)
      form.Show()
      Dim windows = {NewWindow(1), NewWindow(2), NewWindow(3)}
      For Each window In windows
        dock.AddWindow(window)
      Next

      ' Removes the third window, and the test expects the window beside it, the second, to become
      ' active.
      dock.RemoveWindow(windows(2))
      Application.DoEvents()
      Assert.Same(windows(1), dock.ActiveWindow)

      ' Selecting the first tab makes the first window active. Removing it then checks that its
      ' neighbour, the second window, takes over and that the second window's container is
      ' visible.
      DirectCast(dock.Controls(0), TabControl).SelectedIndex = 0
      dock.RemoveWindow(windows(0))
      Application.DoEvents()
      Assert.Same(windows(1), dock.ActiveWindow)
      Assert.True(windows(1).Parent.Visible)
    End Using
  End Sub

  ''' <summary>
  ''' Runs the designer setup and SetupScreen in its constructor. Press feeds a key straight into
  ''' the form's own OnKeyDown, with no real key press.
  ''' </summary>
  Private Class TestMainForm
    Inherits MainForm

    Public Sub New()
      InitializeComponent()
      SetupScreen()
    End Sub

    Public Sub Press(keyData As Keys)
      OnKeyDown(New KeyEventArgs(keyData))
    End Sub
  End Class

  <Fact>
  Public Sub CtrlF4ClosesTheActiveScreenButNotWhileItHoldsUnsavedChanges()
    Using form As New TestMainForm()
      form.Show()
      form.OpenScreen(GetType(DialogTests.TestConfiguration), New DialogTests.TestParameters With {.ChosenID = 1})
      form.OpenScreen(GetType(DialogTests.TestConfiguration), New DialogTests.TestParameters With {.ChosenID = 2})
      Dim first = form.ScreenDock.Windows(0)

      ' With the other windows set to Read, Ctrl+F4 must close nothing, so both screens stay open.
      form.SetNonActiveWindows(PermissionType.Read)
      form.Press(Keys.Control Or Keys.F4)
      Assert.Equal(2, form.ScreenDock.Windows.Count)

      ' Back at Enabled, Ctrl+F4 closes the active screen, the second one opened, leaving only the
      ' first.
      form.SetNonActiveWindows(PermissionType.Enabled)
      form.Press(Keys.Control Or Keys.F4)
      Assert.Equal({first}, form.ScreenDock.Windows)

      ' The only screen left, with the focus in it, closes too.
      Dim box As New TextBox()
      ' The focus is moved into a child control of the last screen, and DoEvents lets it settle
      ' before the key is pressed.
      first.Controls.Add(box)
      box.Focus()
      Application.DoEvents()
      form.Press(Keys.Control Or Keys.F4)
      Application.DoEvents()
      Assert.Empty(form.ScreenDock.Windows)
    End Using
  End Sub

End Class
