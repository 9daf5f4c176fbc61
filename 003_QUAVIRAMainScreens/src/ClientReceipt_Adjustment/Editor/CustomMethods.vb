' Supplies the editor's custom pre-save hook, which BusinessLogic.MainSaveButton_Click calls after
' the DataBinder's own pre-save check and before saving. It normalises the entered amount's sign
' into the IsPayment flag.
Imports CloudStreet.Reporting.Common.Structures
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Common
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Ctls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.SpecialClasses
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.ClientReceipt_Adjustment.Editor.UserControls
Imports Telerik.WinControls.Data
Imports QUAVIRA.Main.Screens.Common
Imports QUAVIRA.Main.WCF
Namespace ClientReceipt_Adjustment.Editor
Public Class CustomMethods
  Inherits Global.CloudStreet.WinForms.Base.CustomMethods

  Private _cfg As Configuration

  Friend Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub
  ''' <summary>
  ''' A negative amount becomes positive and marks the receipt as a payment: -50 becomes 50 with
  ''' IsPayment True, while 50 or 0 stays as it is with IsPayment False. It always returns success,
  ''' so the save continues.
  ''' </summary>
  Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
    With _cfg.Fields
      If (.ReceiptAmtTextBox.Value < 0) Then
        .ReceiptAmtTextBox.Value *= -1
        .IsPayment = True
      Else
        .IsPayment = False
      End If
    End With

    Return New CustomMethodSuccess
  End Function

End Class
End Namespace
