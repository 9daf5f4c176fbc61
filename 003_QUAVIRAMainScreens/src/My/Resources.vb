Namespace My.Resources

  ''' <summary>The program's resources: its window icon (a blank placeholder), embedded in the assembly.</summary>
  <Global.Microsoft.VisualBasic.HideModuleName()>
  Friend Module Resources

    Friend ReadOnly Property WindowsApplicationIcon As Global.System.Drawing.Icon
      Get
        Using stream = GetType(Resources).Assembly.GetManifestResourceStream("WindowsApplicationIcon.ico")
          Return New Global.System.Drawing.Icon(stream)
        End Using
      End Get
    End Property

  End Module

End Namespace
