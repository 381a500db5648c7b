' Stand-in for the USPS Web Tools Carrier Pickup API, started from the command line:
'   dotnet run --project stubs/UspsWebTools -- <port> <certificate PEM file> <USPS user ID> <proxy ID> <proxy password>
Module Program
    Sub Main(ByVal Args As String())
        If Args.Length <> 5 Then
            Console.Error.WriteLine("USAGE: UspsWebTools <port> <certificate PEM file> <USPS user ID> <proxy ID> <proxy password>")
            Environment.Exit(2)
        End If
        Dim Server As UspsWebToolsServer = UspsWebToolsServer.Start(CInt(Args(0)), Args(1), Args(2), Args(3), Args(4))
        Console.WriteLine("USPS Web Tools stand-in listening as a proxy on 127.0.0.1:" & Server.Port & "; certificate in " & Args(1))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
