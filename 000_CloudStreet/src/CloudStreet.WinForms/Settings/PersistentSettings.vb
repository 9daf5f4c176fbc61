Imports System.IO

Namespace CloudStreet.WinForms.Settings

  ''' <summary>
  ''' Settings kept between runs (the last sign-in and the window), in a text file of name=value lines in the
  ''' user's application-data folder.
  ''' </summary>
  Public Class PersistentSettings

    ''' <summary>
    ''' Nullable and string settings left Nothing are not written by Save, so Load leaves them
    ''' Nothing.
    ''' </summary>
    Public Property LastAppInstance As Integer?
    Public Property LastDatabaseUser As String
    Public Property LastDatabaseServer As String
    Public Property LastDatabase As String
    Public Property LastApplicationBackColor As Color?
    ' A window whose size was never kept opens maximized: a window of no size cannot be drawn.
    Public Property AppWindowState As FormWindowState = FormWindowState.Maximized
    Public Property AppWindowLoc As Point
    Public Property AppWindowSize As Size

    Friend Shared ReadOnly Property FilePath As String
      Get
        ' The file lives in the roaming application-data folder, under
        ' CloudStreet\WinForms.settings.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CloudStreet", "WinForms.settings")
      End Get
    End Property

    Friend Shared Function Load() As PersistentSettings
      Dim settings As New PersistentSettings
      ' With no file, the defaults are returned, and the window opens maximized.
      If Not File.Exists(FilePath) Then Return settings
      For Each line In File.ReadAllLines(FilePath)
        Dim i = line.IndexOf("="c)
        ' Lines with no '=' or an empty name are skipped. Only the first '=' splits, so
        ' "LastDatabase=a=b" gives the value "a=b". Unknown names are ignored.
        If i < 1 Then Continue For
        Dim value = line.Substring(i + 1)
        Select Case line.Substring(0, i)
          ' A value that is not a number makes CInt throw out of Load.
          Case NameOf(LastAppInstance) : settings.LastAppInstance = CInt(value)
          Case NameOf(LastDatabaseUser) : settings.LastDatabaseUser = value
          Case NameOf(LastDatabaseServer) : settings.LastDatabaseServer = value
          Case NameOf(LastDatabase) : settings.LastDatabase = value
          ' Colors are kept as ARGB integers; opaque white is stored as -1.
          Case NameOf(LastApplicationBackColor) : settings.LastApplicationBackColor = Color.FromArgb(CInt(value))
          ' Stored as the enum's integer: Normal 0, Minimized 1, Maximized 2.
          Case NameOf(AppWindowState) : settings.AppWindowState = CType(CInt(value), FormWindowState)
          Case NameOf(AppWindowLoc)
            ' Stored as "x,y", for example "10,20". A value with no comma throws on the second
            ' index.
            Dim xy = value.Split(","c)
            settings.AppWindowLoc = New Point(CInt(xy(0)), CInt(xy(1)))
          Case NameOf(AppWindowSize)
            Dim wh = value.Split(","c)
            settings.AppWindowSize = New Size(CInt(wh(0)), CInt(wh(1)))
        End Select
      Next
      ' Save always writes a size, so an unset one comes back as "0,0". That empty size overrides
      ' whatever state was stored and forces Maximized.
      If settings.AppWindowSize.IsEmpty Then settings.AppWindowState = FormWindowState.Maximized
      Return settings
    End Function

    Public Sub Save()
      Dim lines As New List(Of String)
      If LastAppInstance.HasValue Then lines.Add($"{NameOf(LastAppInstance)}={LastAppInstance.Value}")
      If LastDatabaseUser IsNot Nothing Then lines.Add($"{NameOf(LastDatabaseUser)}={LastDatabaseUser}")
      If LastDatabaseServer IsNot Nothing Then lines.Add($"{NameOf(LastDatabaseServer)}={LastDatabaseServer}")
      If LastDatabase IsNot Nothing Then lines.Add($"{NameOf(LastDatabase)}={LastDatabase}")
      If LastApplicationBackColor.HasValue Then lines.Add($"{NameOf(LastApplicationBackColor)}={LastApplicationBackColor.Value.ToArgb()}")
      ' The three window lines are always written, whatever their values.
      lines.Add($"{NameOf(AppWindowState)}={CInt(AppWindowState)}")
      lines.Add($"{NameOf(AppWindowLoc)}={AppWindowLoc.X},{AppWindowLoc.Y}")
      lines.Add($"{NameOf(AppWindowSize)}={AppWindowSize.Width},{AppWindowSize.Height}")
      ' Creates the CloudStreet folder on first save; it does nothing when the folder already
      ' exists.
      Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
      ' Replaces the whole file each time.
      File.WriteAllLines(FilePath, lines)
    End Sub

  End Class

End Namespace
