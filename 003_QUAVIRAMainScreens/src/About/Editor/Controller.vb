Namespace About.Editor

''' <summary>
''' Wires control events to BusinessLogic; built once per Configuration.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)

        With config
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        End With

    End Sub

End Class

End Namespace
