Namespace CloudStreet.WinForms.Base

  ''' <summary>The running application: its main form.</summary>
  Public Module App
    ''' <summary>
    ''' Set only by MainForm's constructor through SetMainForm, so it is Nothing until a MainForm
    ''' exists; each newer MainForm replaces it.
    ''' </summary>
    Private _mainForm As MainForm

    Public ReadOnly Property MainForm As MainForm
      Get
        Return _mainForm
      End Get
    End Property

    ''' <summary>
    ''' Friend, so only code in this assembly can change which form is main.
    ''' </summary>
    Friend Sub SetMainForm(form As MainForm)
      _mainForm = form
    End Sub
  End Module

End Namespace
