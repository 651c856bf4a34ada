using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.CSharp;
using SVGVIEW;

// The viewer tests show forms and close the message boxes they find: one test runs at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

// Shows documents in an SVGViewControl docked in a form, as the example host does, on the test's thread.
// Message boxes the control opens are closed at once; their caption and text are kept in Dialogs.
sealed class ViewerRun : IDisposable
{
    public readonly List<string> Dialogs = new List<string>();
    public readonly List<object> Data = new List<object>();
    public readonly SVGViewControl View = new SVGViewControl { Dock = DockStyle.Fill };
    readonly Form form = new Form { ClientSize = new System.Drawing.Size(200, 200) };
    readonly Timer closer = new Timer { Interval = 50 };

    public ViewerRun()
    {
        form.Controls.Add(View);
        View.SetData += ob => Data.Add(ob);
        closer.Tick += delegate
        {
            foreach (Form open in Application.OpenForms)
                if (open != form && !open.InvokeRequired) // not a form that another test's thread left
                {
                    FieldInfo text = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                    Dialogs.Add(open.Text + ": " + (text != null ? text.GetValue(open) : ""));
                    open.Close();
                    break;
                }
        };
        closer.Start();
        form.Show();
    }

    public void Load(string body, string namespaces = "")
    {
        View.srcXML = "<svg xmlns='http://www.w3.org/2000/svg' xmlns:xlink='http://www.w3.org/1999/xlink' " + namespaces +
            " width='100' height='100'>" + body + "</svg>";
    }

    // Pumps messages until the condition holds or the time is up; returns the condition.
    public bool Until(Func<bool> done, int milliseconds = 5000)
    {
        Stopwatch watch = Stopwatch.StartNew();
        while (!done() && watch.ElapsedMilliseconds < milliseconds)
        {
            Application.DoEvents();
            System.Threading.Thread.Sleep(20);
        }
        return done();
    }

    public float Width(string id)
    {
        return ((SVGDOM.ISvgRectElement)View.Document.getElementById(id)).width.animVal.value;
    }

    // Closing the viewer while its animation thread is still starting stops Mono itself
    // (a ThreadAbortException that can't be made), so the thread gets a moment to run first.
    public void Dispose()
    {
        Until(() => false, 300);
        closer.Dispose();
        form.Dispose();
    }

    // Compiles C# source into a DLL in a temporary folder, referencing the viewer, and returns its path.
    public static string CompileDll(string source)
    {
        string dll = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".dll");
        CompilerParameters options = new CompilerParameters(new[] { "System.dll", "System.Windows.Forms.dll", typeof(SVGViewControl).Assembly.Location }, dll);
        CompilerResults results = new CSharpCodeProvider().CompileAssemblyFromSource(options, source);
        if (results.Errors.HasErrors)
            throw new InvalidOperationException(results.Errors[0].ToString());
        return dll;
    }
}
