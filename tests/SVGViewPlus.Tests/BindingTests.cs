/*
 * Checks that a set animation takes its to value from a data element: either a SOAP web request
 * whose body carries other elements' values, or a call into a compiled assembly. Each test loads
 * Target plus a data element into a ViewerRun, declaring that element's prefix, and polls the
 * width of rect r, which starts at 10. The SOAP test serves the call from its own HttpListener on
 * a background thread and keeps the request body and SOAPAction header, which it checks after the
 * viewer and listener are disposed. The failure tests expect the width to stay 10.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Xunit;

[Collection("Viewer")]
public class BindingTests
{
    /// <summary>
    /// src is 12 wide and 10 high and the pattern p has no x, so request placeholders resolve to
    /// 12, 10 and 0, the values the theory substitutes; the set's {data} names the element with id
    /// data.
    /// </summary>
    const string Target = "<pattern id='p' width='5' height='5'/><rect id='src' width='12' height='10'/><rect id='r' y='20' width='10' height='10'>" +
        "<set attributeName='width' to='{data}' begin='0s' dur='10s'/></rect>";

    /// <summary>
    /// Appends a data element that posts a SOAP envelope to url, with parameters inside GetWidth; a
    /// braced name such as {src.width} stands for that element's attribute value.
    /// </summary>
    static string WebRequest(string url, string parameters = "<w>{src.width}</w>")
    {
        return Target + "<wr:webrequest id='data' url='" + url + "'><wr:soap><soap:Envelope xmlns:soap='http://schemas.xmlsoap.org/soap/envelope/'>" +
            "<soap:Body><GetWidth xmlns='http://tempuri.org'>" + parameters + "</GetWidth></soap:Body></soap:Envelope></wr:soap></wr:webrequest>";
    }

    /// <summary>
    /// Binding to port 0 makes the system choose an unused loopback port; the number is read and
    /// the port released, so the caller can listen there or count on nothing listening.
    /// </summary>
    static int FreePort()
    {
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        return port;
    }

    [Theory]
    [InlineData("<w>{src.width}</w>")]
    [InlineData("<w>{src.width}</w><h>{src.height}</h>")]
    [InlineData("<w>{src.width}</w><x>{p.x}</x>")]
    public void SetTakesTheResultOfASoapCallThatCarriesAnotherElementsValue(string parameters)
    {
        // HttpListener prefixes must end with a slash.
        string url = "http://127.0.0.1:" + FreePort() + "/service/";
        string request = null, action = null;
        using (HttpListener listener = new HttpListener())
        {
            listener.Prefixes.Add(url);
            listener.Start();
            // Serves SOAP calls until the listener closes.
            new Thread(() =>
            {
                try
                {
                    // Serves any number of calls; GetContext throws once the listener is disposed,
                    // and the empty catch then ends the thread.
                    while (true)
                    {
                        HttpListenerContext context = listener.GetContext();
                        // Only the last call's header and body are kept; the asserts after the
                        // using blocks read them.
                        action = context.Request.Headers["SOAPAction"];
                        request = new StreamReader(context.Request.InputStream).ReadToEnd();
                        // The result 77 is what the set should apply, so r reaching width 77
                        // proves the whole round trip.
                        byte[] answer = Encoding.UTF8.GetBytes("<soap:Envelope xmlns:soap='http://schemas.xmlsoap.org/soap/envelope/'><soap:Body>" +
                            "<GetWidthResponse xmlns='http://tempuri.org'><GetWidthResult>77</GetWidthResult></GetWidthResponse></soap:Body></soap:Envelope>");
                        context.Response.ContentType = "text/xml";
                        context.Response.OutputStream.Write(answer, 0, answer.Length);
                        context.Response.Close();
                    }
                }
                catch (Exception) { }
            }) { IsBackground = true }.Start();

            using (ViewerRun run = new ViewerRun())
            {
                run.Load(WebRequest(url, parameters), "xmlns:wr='urn:webrequest'");
                Assert.True(run.Until(() => run.Width("r") == 77), "width " + run.Width("r"));
            }
        }
        // The expected SOAPAction is the body element's namespace followed by /GetWidth.
        Assert.Equal("http://tempuri.org/GetWidth", action);
        // For the third case the body must contain <w>12</w><x>0</x>.
        Assert.Contains(parameters.Replace("{src.width}", "12").Replace("{src.height}", "10").Replace("{p.x}", "0"), request);
    }

    [Fact]
    public void UnreachableServiceLeavesTheValueAndTheViewerRunning()
    {
        using (ViewerRun run = new ViewerRun())
        {
            // Nothing listens on a fresh free port, so the connection is refused.
            run.Load(WebRequest("http://127.0.0.1:" + FreePort() + "/service/"), "xmlns:wr='urn:webrequest'");
            // A refused connection takes under a second here; it must not end the animation thread.
            run.Until(() => !run.View.AnimateThread1.IsAlive, 2000);
            Assert.Equal(10, run.Width("r"));
            Assert.True(run.View.AnimateThread1.IsAlive);
        }
    }

    static string AssemblyCall()
    {
        // Twice doubles an integer string, so the parameter 21 should give a width of 42.
        string dll = ViewerRun.CompileDll("public static class Calc { public static string Twice(string s) { return (int.Parse(s) * 2).ToString(); } }");
        return Target + "<ac:assemblycall id='data' url='" + dll + "' type='Calc' method='Twice'><ac:parameter>21</ac:parameter></ac:assemblycall>";
    }

    [Fact]
    public void SetTakesTheResultOfAnAssemblyCall()
    {
        using (ViewerRun run = new ViewerRun())
        {
            // Level 1 is set before Load; the next test leaves the level as it starts and expects
            // the call refused.
            run.View.SecurityLevel = 1;
            run.Load(AssemblyCall(), "xmlns:ac='urn:assemblycall'");
            Assert.True(run.Until(() => run.Width("r") == 42), "width " + run.Width("r"));
        }
    }

    [Fact]
    public void AssemblyCallIsRefusedAtTheProtectedSecurityLevel()
    {
        using (ViewerRun run = new ViewerRun())
        {
            run.Load(AssemblyCall(), "xmlns:ac='urn:assemblycall'");
            // A condition that never holds waits the full 500 ms, giving the call time to run
            // before the width is read.
            run.Until(() => false, 500);
            Assert.Equal(10, run.Width("r"));
        }
    }
}
