/*
 * Runs documents whose scripts reach the host and checks what they did through ViewerRun. Data
 * collects every value a script passes to SetUserData. Dialogs holds the caption and text of each
 * message box the viewer opens, which the helper closes at once. The cases cover inline C#, a
 * compiled DLL, a linked .cs file, a JScript block, and the switches and security level that keep
 * scripts from compiling.
 */
using System.IO;
using System.Linq;
using Xunit;

[Collection("Viewer")]
public class ScriptTests
{
    /// <summary>
    /// Initialize casts the document's window to the control and calls it directly. The alert shows
    /// with an empty caption, so it is recorded as ": hi there".
    /// </summary>
    const string CSharpApp = "<script type='text/csharp'><![CDATA[using System; using System.Windows.Forms; using SVGDOM;\n" +
        "public class App : IApplication { public void Initialize(ISvgDocument doc) {\n" +
        "SVGVIEW.SVGViewControl window = (SVGVIEW.SVGViewControl)doc.window;\n" +
        "window.setTimeout(\"tick()\", 10); window.SetUserData(\"hello\"); window.alert(\"hi there\"); } }]]></script>";
    const string JScript = "<script type='text/ecmascript'>function tick() { alert('x'); }</script>";

    [Fact]
    public void CSharpScriptCallsTheHostThroughItsWindow()
    {
        using (ViewerRun run = new ViewerRun())
        {
            run.Load(CSharpApp);
            Assert.Equal(new object[] { "hello" }, run.Data);
            Assert.Equal(new[] { ": hi there" }, run.Dialogs);
        }
    }

    [Fact]
    public void ScriptDllIsLoadedAndInitialized()
    {
        string dll = ViewerRun.CompileDll("using SVGDOM; public class App : IApplication { public void Initialize(ISvgDocument doc) { " +
            "((SVGVIEW.SVGViewControl)doc.window).SetUserData(doc.getElementById(\"r\")); } }");
        using (ViewerRun run = new ViewerRun())
        {
            run.Load("<rect id='r' width='5' height='5'/><script xlink:href='" + dll + "'/>");
            // Assert.Same proves the DLL received the live document: the value it stored is the
            // very element the view's document returns.
            Assert.Same(run.View.Document.getElementById("r"), Assert.Single(run.Data));
        }
    }

    [Fact]
    public void CSharpFileWithoutATypeIsCompiledByItsExtension()
    {
        string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".cs");
        File.WriteAllText(file, "using System; using System.Globalization; using System.Windows.Forms; using SVGDOM;\n" +
            "public class App : IApplication { public void Initialize(ISvgDocument doc) {\n" +
            "((SVGVIEW.SVGViewControl)doc.window).SetUserData(1.5.ToString(CultureInfo.InvariantCulture)); } }");
        using (ViewerRun run = new ViewerRun())
        {
            run.Load("<script xlink:href='" + file + "'/>");
            // No dialog means the .cs file compiled even without a type attribute. Formatting with
            // the invariant culture keeps the value "1.5" under any culture.
            Assert.Empty(run.Dialogs);
            Assert.Equal(new object[] { "1.5" }, run.Data);
        }
    }

    [Fact]
    public void JScriptGoesToTheJScriptCompilerAndItsErrorIsShown()
    {
        using (ViewerRun run = new ViewerRun())
        {
            run.Load(JScript);
            Assert.StartsWith("Compile Error: Error: ", Assert.Single(run.Dialogs));
        }
    }

    [Fact]
    public void CSharpCompileErrorIsShownWithItsLineAndNothingRuns()
    {
        using (ViewerRun run = new ViewerRun())
        {
            run.Load("<script type='text/csharp'>using SVGDOM;\npublic class App : IApplication { void Initialize( }</script>");
            string dialog = Assert.Single(run.Dialogs);
            Assert.StartsWith("Compile Error: Error: CS", dialog);
            // The broken Initialize sits on the source's second line, which the message must
            // report.
            Assert.Contains(" Line - 2", dialog);
            Assert.Empty(run.Data);
        }
    }

    /// <summary>
    /// With .NET off, the C# app stores no data and the JScript block gives its one compile error.
    /// With JScript off, the app runs and no compile error appears. The "hi there" alert is not
    /// counted by the filter.
    /// </summary>
    [Theory]
    [InlineData(false, true, 0, 1)]
    [InlineData(true, false, 1, 0)]
    public void EnableSwitchesLeaveTheirLanguageOut(bool dotNet, bool jscript, int csharpRan, int jscriptErrors)
    {
        using (ViewerRun run = new ViewerRun())
        {
            run.View.EnableDotNetScript = dotNet;
            run.View.EnableJScriptScript = jscript;
            run.Load(CSharpApp + JScript);
            Assert.Equal(csharpRan, run.Data.Count);
            Assert.Equal(jscriptErrors, run.Dialogs.Count(d => d.StartsWith("Compile Error")));
        }
    }

    [Fact]
    public void ScriptsCompileOnlyAtTheProtectedSecurityLevel()
    {
        using (ViewerRun run = new ViewerRun())
        {
            // Security level 1 must stop compilation silently, with no data and no compile dialog.
            run.View.SecurityLevel = 1;
            run.Load(CSharpApp);
            Assert.Empty(run.Data);
            Assert.Empty(run.Dialogs);
        }
    }
}
