Namespace CloudStreet.WinForms.Helpers

  ''' <summary>The message boxes of the application, titled with WFSV.AppTitle.</summary>
  Public Module MessageBoxHelper

    ''' <summary>
    ''' Icon picks Error when isError and Information otherwise; nothing is returned because OK is
    ''' the only choice.
    ''' </summary>
    Public Sub ShowOK(userMessage As String, Optional isError As Boolean = False)
      MessageBox.Show(userMessage, Settings.WFSV.AppTitle, MessageBoxButtons.OK, Icon(isError))
    End Sub

    ''' <summary>
    ''' Unlike ShowOK, the non-error icon is Question, so the icon is chosen here rather than by
    ''' Icon; callers compare the result with DialogResult.Yes.
    ''' </summary>
    Public Function ShowYesNo(message As String, Optional isError As Boolean = False) As DialogResult
      Return MessageBox.Show(message, Settings.WFSV.AppTitle, MessageBoxButtons.YesNo, If(isError, MessageBoxIcon.Error, MessageBoxIcon.Question))
    End Function

    ''' <summary>
    ''' Closing the box with Esc gives Cancel, as the Cancel button does.
    ''' </summary>
    Public Function ShowOKCancel(message As String) As DialogResult
      Return MessageBox.Show(message, Settings.WFSV.AppTitle, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
    End Function

    Private Function Icon(isError As Boolean) As MessageBoxIcon
      Return If(isError, MessageBoxIcon.Error, MessageBoxIcon.Information)
    End Function

  End Module

End Namespace
