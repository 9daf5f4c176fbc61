''' <summary>
''' Sage50API.exe, started without arguments by SageHelper.OpenConnection and ended by
''' SageHelper.CloseConnection killing the process. It serves until then.
''' </summary>
Module Program

    Sub Main()
        Dim host As New ServiceHost(GetType(Service))
        host.AddServiceEndpoint(GetType(IService), Application.GetBinding(), Sage50APIHelper.API_ADDRESS)
        host.Open()
        Console.WriteLine($"Sage 50 API listening on {Sage50APIHelper.API_ADDRESS}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
