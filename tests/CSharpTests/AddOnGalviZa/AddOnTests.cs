/*
 * Tests an add-on's sendData against a GalviZaShop.Shop started for each call on a free loopback
 * port. Send builds a CRLF-separated login block from the shop URL, user and password, and passes
 * the item blocks unchanged. Each test checks the boolean result and the message returned through
 * the ref argument.
 */
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using Xunit;

namespace AddOnGalviZa
{
    public class AddOnTests
    {
        static bool Send(string password, List<string> items, out string msg, string user = "kunde1")
        {
            // Port 0 makes the OS pick a free loopback port. The listener is stopped at once so
            // the shop can bind that port itself.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start(); int port = ((IPEndPoint)l.LocalEndpoint).Port; l.Stop();
            // The shop is built with "geheim", which the tests treat as the correct password. The
            // using block shuts it down after each send.
            using (var shop = new GalviZaShop.Shop(port, user, "geheim"))
            {
                AddOnInterface.IAddOn addOn = new AddOn();
                msg = null;
                return addOn.sendData("LoginUrl=" + shop.Url + "\r\nLoginUserId=" + user + "\r\nLoginPassword=" + password, items, ref msg);
            }
        }

        [Fact]
        public void GoodOrder_SucceedsWithShopMessage()
        {
            // The middle item has an empty Artikel, and the expected message lists only A-100 and
            // B-200, so such items must be left out of the order.
            Assert.True(Send("geheim", new List<string> { "Artikel=A-100\r\nMenge=3", "Artikel=\r\nMenge=9", "Artikel=B-200\r\nMenge=1" }, out string msg));
            Assert.Equal("Order received: A-100 x 3, B-200 x 1", msg);
        }

        [Fact]
        public void WrongPassword_Fails()
        {
            Assert.False(Send("falsch", new List<string> { "Artikel=A-100\r\nMenge=3" }, out string msg));
            Assert.Equal("Login failed for kunde1", msg);
        }

        [Fact]
        public void QuotesBackslashesAndAtSigns_GoOutAsJsonText()
        {
            Assert.True(Send("geheim", new List<string> { "Artikel=A\"100\r\nMenge=3" }, out string msg, "Lager\\Nord \"1\""));
            Assert.Equal("Order received: A\"100 x 3", msg);
            Assert.True(Send("geheim", new List<string> { "Artikel=A-100\r\nMenge=3" }, out msg, "info@3dprint.de"));
            // A password containing a quote and a backslash must be sent as text and simply fail
            // the login, not break the request.
            Assert.False(Send("ge\"heim\\", new List<string> { "Artikel=A-100\r\nMenge=3" }, out msg));
            Assert.Equal("Login failed for kunde1", msg);
        }
    }
}
