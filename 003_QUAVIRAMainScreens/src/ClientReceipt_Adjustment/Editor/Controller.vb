' Connects the save and cancel buttons, the amount text box and the date picker to their
' BusinessLogic handlers, so each of these user events runs in BusinessLogic.
Option Explicit On
Option Infer Off
Option Strict On

Namespace ClientReceipt_Adjustment.Editor
    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                ' This works because Configuration.Initialise creates Fields and BusinessLogic
                ' before it builds this Controller.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ReceiptAmtTextBox.TextChanged, AddressOf .BusinessLogic.ReceiptAmtTextBox_TextChanged
                AddHandler .Fields.ReceiptDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.ReceiptDateTimeDateTimePicker_ValueChanged
            End With
        End Sub
    End Class
End Namespace
