/*
 * Shows frmWebBrowser modally for each job and checks what reaches a loopback HTTP server. The
 * constructor starts an HttpListener on port 25005, whose background thread records every
 * requested path and query in hits and answers with a small form page. It also puts an xdg-open
 * script first on PATH. Show opens the form and lets a timer press its close button. Hit polls
 * hits, so external-browser tests can wait for the request to arrive.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace WebBrowserIntern
{
    /// <summary>
    /// Jobs of frmWebBrowser under Xvfb against a page on an HttpListener on loopback. Mono's WebBrowser has no
    /// engine here and loads nothing.
    /// </summary>
    public class WebBrowserTests : IDisposable
    {
        const string Root = "http://127.0.0.1:25005/";
        readonly HttpListener listener = new HttpListener();
        /// <summary>
        /// The listener thread writes to this list and Hit reads it, so every access locks on the
        /// list.
        /// </summary>
        readonly List<string> hits = new List<string>();

        public WebBrowserTests()
        {
            listener.Prefixes.Add(Root);
            listener.Start();
            new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        // GetContext blocks until a request arrives. Close in Dispose makes it
                        // throw, which ends the loop.
                        var c = listener.GetContext();
                        lock (hits) hits.Add(c.Request.Url.PathAndQuery);
                        var page = Encoding.UTF8.GetBytes("<html><body><input id='name'/></body></html>");
                        c.Response.OutputStream.Write(page, 0, page.Length);
                        c.Response.Close();
                    }
                }
                catch (Exception) { } // listener closed
            }) { IsBackground = true }.Start();
            // The desktop's opener, as the form calls it on Mono, stands in as a script that fetches the address.
            var bin = System.IO.Directory.CreateDirectory(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "wbi-bin")).FullName;
            // The script fetches its first argument silently with curl, so opening an address
            // becomes a request the listener records.
            System.IO.File.WriteAllText(bin + "/xdg-open", "#!/bin/sh\nexec curl -so /dev/null \"$1\"\n");
            System.Diagnostics.Process.Start("chmod", "+x " + bin + "/xdg-open").WaitForExit();
            // The folder is prepended only once per process; later test objects find PATH already
            // starting with it.
            if (!Environment.GetEnvironmentVariable("PATH").StartsWith(bin))
                Environment.SetEnvironmentVariable("PATH", bin + ":" + Environment.GetEnvironmentVariable("PATH"));
        }

        public void Dispose() => listener.Close();

        // Shows the form as the program does (Load runs the job); a timer then presses the form's own close button.
        static frmWebBrowser Show(frmWebBrowser f)
        {
            using (var t = new System.Windows.Forms.Timer { Interval = 500 })
            {
                // Clicking Close_Button in ToolStrip1 ends ShowDialog, so Show can return the form
                // for the assertions.
                t.Tick += (s, e) => ((ToolStrip)f.Controls["ToolStrip1"]).Items["Close_Button"].PerformClick();
                t.Start();
                f.ShowDialog();
            }
            return f;
        }

        static DataTable Fields()
        {
            var table = new DataTable();
            table.Columns.Add("id");
            table.Columns.Add("value");
            table.Rows.Add("name", "Max");
            table.Rows.Add("city", "Ulm");
            return table;
        }

        bool Hit(string pathAndQuery)
        {
            // Checks up to 100 times, 100 ms apart (about ten seconds in all), for the request
            // made by curl.
            for (int i = 0; i < 100; i++, Thread.Sleep(100))
                lock (hits) if (hits.Contains(pathAndQuery)) return true;
            return false;
        }

        [Fact]
        public void CallWebUrl_JoinsAddressAndReturnsThoughMonoLoadsNothing()
        {
            var f = Show(new frmWebBrowser { pUrl = Root, pUrl2 = "page" });
            // The title is pUrl followed directly by pUrl2 with no separator, so Root's trailing
            // slash joins them.
            Assert.Equal(Root + "page", f.Text);
        }

        [Fact]
        public void CallWebForm_ReturnsWithoutDocumentToFill()
        {
            var f = Show(new frmWebBrowser { pUrl = Root + "form", pDataTable = Fields() });
            Assert.Equal(Root + "form", f.Text);
        }

        [Fact]
        public void ExternBrowser_CallWebUrl_HandsAddressToSystemBrowser()
        {
            Show(new frmWebBrowser { pUrl = Root, pUrl2 = "page", pUseExternBrowser = true });
            Assert.True(Hit("/page"));
        }

        [Fact]
        public void ExternBrowser_CallWebForm_SendsFieldsAsQuery()
        {
            Show(new frmWebBrowser { pUrl = Root + "form?", pDataTable = Fields(), pUseExternBrowser = true });
            // Each row becomes id=value followed by &, appended after the ? that already ends
            // pUrl, so the expected query ends with &.
            Assert.True(Hit("/form?name=Max&city=Ulm&"));
        }
    }
}
