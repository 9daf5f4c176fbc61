Imports CloudStreet.WinForms.Base

''' <summary>
''' A dialog opened by a key press starts with no modifier key held, though Mono missed the key's release (it
''' came while no window of the program had the focus): the full login opened by Alt+F5 took "c" as Alt+C.
''' </summary>
Public Class DialogModifierKeyTests

  Private Class KeyRecordingConfiguration
    Inherits DialogTests.TestConfiguration
    Public Shared ModifiersWhenShown As System.Windows.Forms.Keys

    Public Overrides Sub SelectInitialControl()
      ModifiersWhenShown = System.Windows.Forms.Control.ModifierKeys
      MyBase.SelectInitialControl()
    End Sub
  End Class

  Private Class TestMainForm
    Inherits MainForm
    Public Sub New()
      InitializeComponent()
      SetupScreen()
    End Sub
  End Class

  <Fact>
  Public Sub ADialogOpenedWhileAltIsThoughtHeldStartsWithoutIt()
    Using form As New TestMainForm()
      Dim keyboard = GetType(System.Windows.Forms.Control).Assembly.GetType("System.Windows.Forms.XplatUIX11")?.GetField("Keyboard", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)?.GetValue(Nothing)
      Dim keyState = CType(keyboard.GetType().GetField("key_state_table", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(keyboard), Byte())
      keyState(System.Windows.Forms.Keys.Menu) = CByte(keyState(System.Windows.Forms.Keys.Menu) Or &H80)
      Assert.Equal(System.Windows.Forms.Keys.Alt, System.Windows.Forms.Control.ModifierKeys)

      form.OpenDialog(GetType(KeyRecordingConfiguration), New DialogTests.TestParameters With {.ChosenID = 1})
      Assert.Equal(System.Windows.Forms.Keys.None, KeyRecordingConfiguration.ModifiersWhenShown)
    End Using
  End Sub

End Class
