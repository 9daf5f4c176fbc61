Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Views

''' <summary>
''' What OpenDialog and OpenScreen give back: the dialog's result and fields, or nothing for a screen that failed
''' to start; and what the main form does to the open screens (filter panel, refresh of the active one).
''' </summary>
Public Class DialogTests

  ''' <summary>
  ''' Handed back by OpenDialog; ChosenID lets a test see what ShowScreen copied from the
  ''' parameters.
  ''' </summary>
  Public Class TestFields
    Implements IFields
    ''' <summary>
    ''' The only control GetScreenView places in the content column.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label = New Label With {.Caption = "Test Screen"} Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property ChosenID As Integer?
  End Class

  Public Class TestParameters
    Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    Public Property ChosenID As Integer?
    ''' <summary>
    ''' Makes Initialise report a critical error and stop before any fields are built.
    ''' </summary>
    Public Property IsFailing As Boolean
  End Class

  ''' <summary>A screen that "chooses" its spawn id and closes with OK once shown, as a selector does.</summary>
  Public Class TestConfiguration
    Inherits Configuration
    ''' <summary>
    ''' Kept from Initialise so ShowScreen and Refresh can read ChosenID later.
    ''' </summary>
    Private _parameters As TestParameters

    ''' <summary>
    ''' Shared across instances and tests, so a test that reads these lists clears them first.
    ''' </summary>
    Public Shared ReadOnly Refreshed As New List(Of Integer?)
    Public Shared ReadOnly Opened As New List(Of TestConfiguration)

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      _parameters = DirectCast(spawnParameters, TestParameters)
      ' Any abort state from before is cleared, so a failing start sets it afresh.
      ClearAbortAndClose()
      ScreenTitle = "Test"
      If _parameters.IsFailing Then
        ' Abort code 19 is set, then the main form is told; in TestMainForm that counts the error
        ' and closes the screen. Exiting here leaves _fields Nothing and keeps the instance out of
        ' Opened.
        SetAbortAndClose(19, "no data")
        App.MainForm.ScreenCriticalError(Me)
        Exit Sub
      End If
      _fields = New TestFields()
      Opened.Add(Me)
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
    End Sub

    Public Overrides Sub ShowScreen()
      ' Copying at show time is what makes the fields returned by OpenDialog carry the id, 42 in
      ' the first test.
      CType(_fields, TestFields).ChosenID = _parameters.ChosenID
    End Sub

    Public Overrides Sub Refresh()
      ' Records, in order, the id of each screen that gets refreshed.
      Refreshed.Add(_parameters.ChosenID)
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Dim sections As New List(Of ViewSection) From {New ViewSection}
      ' The 215 here is the width the filter test expects whenever the panel is expanded.
      sections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 215})
      ' The collapsed width of 37 asserted later equals this column's 5 and 2 of horizontal
      ' padding plus its 30-wide cell.
      sections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 0,
                                                     .Padding = New System.Windows.Forms.Padding(5, 0, 2, 10)})
      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 30}}})
      sections(0).AddViewColumn(New ViewColumn With {.Id = CloudStreet.WinForms.Constants.View.CONTENT_PANEL})
      ' The column Ids are what ScreenDock's GetLayoutPanel and GetColumnByLayoutPanel look up.
      sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = Fields.HeaderPanelTitleLabel}}})
      Return New LayoutPanel(sections) With {.Id = CloudStreet.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' Setting DialogResult on the shown modal form ends it with OK at once, so OpenDialog
      ' returns without user input; a screen opened by OpenScreen has no DialogForm and stays
      ' open.
      If DialogForm IsNot Nothing Then DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
  End Class

  Private Class TestMainForm
    Inherits MainForm
    Public Property Errors As Integer

    Public Sub New()
      InitializeComponent()
      SetupScreen()
    End Sub

    Public Overrides Sub ScreenCriticalError(configuration As Configuration, Optional screenName As String = Nothing,
                                             Optional filePath As String = Nothing, Optional methodName As String = Nothing)
      ' Counts each reported failure, then closes the screen with IsAborted set and clears the
      ' abort state afterwards.
      Errors += 1
      configuration.IsAborted = True
      CloseScreen(configuration)
      configuration.ClearAbortAndClose()
    End Sub
  End Class

  <Fact>
  Public Sub ADialogGivesBackItsResultAndItsFields()
    Using form As New TestMainForm()
      Dim result = form.OpenDialog(GetType(TestConfiguration), New TestParameters With {.ChosenID = 42})
      Assert.Equal(System.Windows.Forms.DialogResult.OK, result.Result)
      Assert.Equal(42, CType(result.Fields, TestFields).ChosenID)
    End Using
  End Sub

  <Fact>
  Public Sub AScreenThatFailsToStartIsNotShown()
    Using form As New TestMainForm()
      ' A dialog that fails to start comes back as Cancel.
      Dim result = form.OpenDialog(GetType(TestConfiguration), New TestParameters With {.IsFailing = True})
      Assert.Equal(System.Windows.Forms.DialogResult.Cancel, result.Result)
      form.OpenScreen(GetType(TestConfiguration), New TestParameters With {.IsFailing = True}, True)
      Assert.Empty(form.ScreenDock.Windows)
      ' One error per failed start: the dialog and the screen.
      Assert.Equal(2, form.Errors)

      form.OpenScreen(GetType(TestConfiguration), New TestParameters With {.ChosenID = 1}, True)
      form.OpenScreen(GetType(TestConfiguration), New TestParameters With {.ChosenID = 2}, True)
      ' Opening the same configuration type twice leaves one window in the dock.
      Assert.Single(form.ScreenDock.Windows)
      Assert.NotNull(form.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL))
    End Using
  End Sub

  <Fact>
  Public Sub TheFilterPanelCollapsesOnlyWhileContentShowsAndExpandsToItsWidth()
    Using form As New TestMainForm()
      form.OpenScreen(GetType(TestConfiguration), New TestParameters With {.ChosenID = 1}, True)
      Dim expanded = form.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
      Dim collapsed = form.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.COLLAPSED_FILTER_PANEL)

      ' With False the expanded column keeps its 215; with True it drops to 0 and the collapsed
      ' column takes 37.
      form.CollapseFilterPanel(False)
      Assert.Equal(215, expanded.Width)
      form.CollapseFilterPanel(True)
      Assert.Equal(0, expanded.Width)
      Assert.Equal(37, collapsed.Width)
      ' Expanding goes back to the 215 given in GetScreenView and shrinks the collapsed column to
      ' 0.
      form.ExpandFilterPanel(True)
      Assert.Equal(215, expanded.Width)
      Assert.Equal(0, collapsed.Width)
    End Using
  End Sub

  <Fact>
  Public Sub OnlyTheScreenThatBecomesActiveAgainIsRefreshed()
    Using form As New TestMainForm()
      form.Show()
      TestConfiguration.Refreshed.Clear()
      TestConfiguration.Opened.Clear()
      ' Opening screens with False refreshes none of them.
      form.OpenScreen(GetType(TestConfiguration), New TestParameters With {.ChosenID = 1}, False)
      form.OpenScreen(GetType(TestConfiguration), New TestParameters With {.ChosenID = 2}, False)
      Assert.Empty(TestConfiguration.Refreshed)

      ' Closing the second screen (id 2) makes the first active again, and only it is refreshed,
      ' once.
      form.CloseScreen(TestConfiguration.Opened(1))
      Assert.Equal(New Integer?() {1}, TestConfiguration.Refreshed)
    End Using
  End Sub

End Class
