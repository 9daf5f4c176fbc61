Namespace RemoteServer.List
''' <summary>
''' Wires the remote server list controls to their BusinessLogic handlers.
''' </summary>
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.AddRemoteServerButton.Click, AddressOf .BusinessLogic.AddRemoteServerButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        End With
    End Sub

End Class
End Namespace
