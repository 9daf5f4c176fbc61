Namespace Global.QUAVIRA.Main

  ''' <summary>The main form's helpers for screens: running a local job, opening a web page or a file, and the file dialogs.</summary>
  Public Module MainFormHelpers

    ''' <summary>
    ''' Runs a job in this program for the signed-in user (event type Local) and waits for it; a job that
    ''' fails shows its error. True when it completed.
    ''' </summary>
    Public Function ExecuteLocalJob(jobDefID As Integer, parameterText As String) As Boolean
      Dim jobExecutionResult = Global.QUAVIRA.Common.Jobs.JobManager.Execute(jobDefID:=jobDefID, parameterText:=parameterText, localUserID:=Global.CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserID)
      If jobExecutionResult.IsSuccess Then Return True
      Dim customMethodResult As Global.QUAVIRA.Common.Structures.ICustomMethodResult = New Global.QUAVIRA.Common.Structures.CustomMethodError(jobExecutionResult)
      Global.CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(customMethodResult.UserMessage, True)
      Return False
    End Function

    ''' <summary>
    ''' Opens a web address (a postcode map) in the user's browser. Where there is none the user is told so, as
    ''' Product Details' web link does.
    ''' </summary>
    Public Sub ViewItem(url As String)
      If String.IsNullOrEmpty(url) Then Exit Sub
      Try
        Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
      Catch ex As Exception
        Global.CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'{url}' could not be opened: {ex.Message}")
      End Try
    End Sub

    ''' <summary>
    ''' Opens a file (an exported workbook) with its program. Where there is none (a machine without a
    ''' desktop opener) the user is told where the file was saved.
    ''' </summary>
    Public Sub ViewFile(fileName As String)
      If String.IsNullOrEmpty(fileName) Then Exit Sub
      Try
        Process.Start(New ProcessStartInfo(fileName) With {.UseShellExecute = True})
      Catch ex As Exception
        Global.CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"The file was saved as {fileName} but could not be opened: {ex.Message}")
      End Try
    End Sub

    ''' <summary>Asks where to save a file; Nothing when the user cancels.</summary>
    Public Function ShowSaveFileDialog(title As String, initialDirectory As String, filter As String, defaultExt As String) As String
      Using dialog As New SaveFileDialog With {.Title = title, .Filter = filter, .DefaultExt = defaultExt, .AddExtension = True, .OverwritePrompt = True}
        If Not String.IsNullOrEmpty(initialDirectory) Then dialog.InitialDirectory = initialDirectory
        Return If(dialog.ShowDialog() = DialogResult.OK, dialog.FileName, Nothing)
      End Using
    End Function

    ''' <summary>Asks for a file to open; Nothing when the user cancels.</summary>
    Public Function ShowOpenFileDialog(title As String, initialDirectory As String, filter As String, Optional defaultExt As String = Nothing) As String
      Using dialog As New OpenFileDialog With {.Title = title, .Filter = filter, .CheckFileExists = True}
        If Not String.IsNullOrEmpty(initialDirectory) Then dialog.InitialDirectory = initialDirectory
        If Not String.IsNullOrEmpty(defaultExt) Then dialog.DefaultExt = defaultExt
        Return If(dialog.ShowDialog() = DialogResult.OK, dialog.FileName, Nothing)
      End Using
    End Function

  End Module

End Namespace
