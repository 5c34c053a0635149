Imports System.ServiceModel
Imports AddOnIxriza.wsRef
Imports Xunit

Namespace AddOnIxrizawsRef
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own server and client,
    ''' and Dispose shuts both down after it.
    ''' </summary>
    Public Class B2bWsClientTests
        Implements IDisposable

        Private ReadOnly server As B2bWs.Server
        Private ReadOnly client As B2bWsB2bWsPortClient

        Public Sub New()
            ' A listener bound to port 0 gets a free port from the OS. Stopping it releases that
            ' port for the server.
            Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            l.Start() : Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
            server = New B2bWs.Server(port)
            ' A plain BasicHttpBinding to server.Url, matching the server on the loopback port.
            client = New B2bWsB2bWsPortClient(New BasicHttpBinding(), New EndpointAddress(server.Url))
        End Sub

        <Fact>
        Public Sub CheckForExistingUser_KnownAndUnknown()
            ' "demo" is a known user and returns "X". An unknown user comes back with the message
            ' "User not found".
            Assert.Equal("X", client.CheckForExistingUser("WS1", "TOKEN1", "demo", "DE").return_value)
            Assert.Equal("User not found", client.CheckForExistingUser("WS1", "TOKEN1", "nobody", "DE").message)
        End Sub

        <Fact>
        Public Sub GetMaterialsInfo_TwoMaterials()
            ' Two materials go in, and two infos come back in the same order.
            Dim r = client.GetMaterialsInfo("WS1", "TOKEN1", {New WsMaterialIn With {.material = "M-100", .quantity = "4"}, New WsMaterialIn With {.material = "M-200", .quantity = "1"}}, "DE")
            Assert.Equal({"Screw", "Bolt"}, r.materials_info.Select(Function(m) m.description))
            Assert.Equal("1.00", r.materials_info(0).price_infos(0).value)
            Assert.Equal("20", r.materials_info(1).availability(0).quantity)
        End Sub

        <Fact>
        Public Sub OrderCreate_ReturnsOrderWithItems()
            ' server.Orders records the orders the server received, so one call must leave exactly
            ' one.
            Dim o = client.OrderCreate("WS1", "TOKEN1", New AddOnGalviZa.wsRef.WsOrderHeaderIn With {.po_number = "PO-1"},
                                       {New WsOrderItemIn With {.material = "M-100", .quantity = "10"}, New WsOrderItemIn With {.material = "M-200", .quantity = "2"}})
            Assert.Equal("4500000001", o.header.doc_number)
            Assert.Equal({"M-100", "M-200"}, o.items.Select(Function(i) i.material))
            ' The price of the second item is checked as the text "3.0".
            Assert.Equal("3.0", o.items(1).price_infos(0).value)
            Assert.Single(server.Orders)
        End Sub

        <Fact>
        Public Sub WrongToken_ReturnsErrorResult()
            ' A wrong token returns an error result with return_code "1" and a message instead of
            ' throwing.
            Dim r = client.CheckForExistingUser("WS1", "WRONG", "demo", "DE")
            Assert.Equal("1", r.return_code)
            Assert.Equal("Invalid ws_id or token", r.message)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Abort drops the client channel at once, before the server is disposed.
            client.Abort()
            server.Dispose()
        End Sub
    End Class
End Namespace
