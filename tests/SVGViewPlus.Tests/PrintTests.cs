/*
 * Checks that a pageSet shows one page at a time and that printing sends each page as its own job.
 * Page selects the shown page and Painted samples its square at (30, 30). AssertPrints counts the
 * PDF files the printer adds to the folder under HOME. Views come from ExportTests.WithView, and
 * the dialog of Print is answered with ExportTests.Answering.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using SVGVIEW;
using Xunit;

// Printing goes to the default printer: on CI a virtual PDF printer (cups-pdf), which writes each job to ~/PDF.
public class PrintTests
{
    /// <summary>
    /// Both pages draw the same square from 10 to 50, red on the first and blue on the second.
    /// </summary>
    const string TwoPages = "<svg xmlns=\"http://www.w3.org/2000/svg\" width=\"100\" height=\"100\"><pageSet>" +
        "<page id='one'><rect x='10' y='10' width='40' height='40' fill='red'/></page>" +
        "<page id='two'><rect x='10' y='10' width='40' height='40' fill='blue'/></page></pageSet></svg>";

    static Color Painted(SVGViewControl view)
    {
        using (Bitmap bmp = new Bitmap(100, 100))
        using (Graphics g = Graphics.FromImage(bmp))
        {
            g.Clear(Color.White);
            view.PaintSVGElements(g, null);
            return bmp.GetPixel(30, 30);
        }
    }

    static readonly string PdfFolder = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF");

    /// <summary>
    /// An empty list when the folder does not exist yet.
    /// </summary>
    static string[] Pdfs() { return Directory.Exists(PdfFolder) ? Directory.GetFiles(PdfFolder, "*.pdf") : new string[0]; }

    // Runs the print call and waits (bounded) for the printer to write the given number of new PDFs.
    static void AssertPrints(int jobs, Action print)
    {
        string[] before = Pdfs();
        print();
        string[] added = new string[0];
        // At most 120 polls 250 ms apart, about 30 seconds, stopping once enough new files exist.
        for (int tries = 0; tries < 120 && added.Length < jobs; tries++)
        {
            Thread.Sleep(250);
            added = Pdfs().Except(before).ToArray();
        }
        // The extra wait and exact count make a surplus job fail the test as well as a missing
        // one.
        Thread.Sleep(500);
        Assert.Equal(jobs, Pdfs().Except(before).Count());
    }

    [Fact]
    public void PageSetShowsOnePageAtATime()
    {
        ExportTests.WithView(TwoPages, view =>
        {
            Assert.Equal(2, view.PageCount);
            Assert.Equal(Color.Red.ToArgb(), Painted(view).ToArgb());
            view.Page = 1;
            Assert.Equal(Color.Blue.ToArgb(), Painted(view).ToArgb());
        });
        // pageSet is replaced first; replacing page first would leave gSet. With only groups there
        // is one page, and setting Page to 1 leaves it at 0.
        ExportTests.WithView(TwoPages.Replace("pageSet", "g").Replace("page", "g"), view =>
        {
            Assert.Equal(1, view.PageCount);
            view.Page = 1;
            Assert.Equal(0, view.Page);
        });
    }

    [Fact]
    public void PrintHeadlessPrintsEachPageAsAJobAndKeepsTheCurrentPage()
    {
        ExportTests.WithView(TwoPages, view =>
        {
            List<int> printed = new List<int>();
            // StartPrint logs the page being printed and EndPrint logs -1, so the sequence 0, -1,
            // 1, -1 shows two separate jobs starting from page 0, although Page was 1, and Page
            // must be 1 again afterwards.
            view.StartPrint += g => printed.Add(view.Page);
            view.EndPrint += g => printed.Add(-1);
            view.Page = 1;
            AssertPrints(2, view.PrintHeadless);
            Assert.Equal(new[] { 0, -1, 1, -1 }, printed);
            Assert.Equal(1, view.Page);
        });
    }

    [Fact]
    public void PrintPrintsWhatTheDialogAcceptsAndNothingWhenCancelled()
    {
        ExportTests.WithView(TwoPages, view =>
        {
            int pages = 0;
            view.StartPrint += g => pages++;
            // A cancelled dialog must still have been shown, Print returns Cancel and no page
            // starts printing.
            Assert.NotNull(ExportTests.Answering(DialogResult.Cancel, () => Assert.Equal(DialogResult.Cancel, view.Print())));
            Assert.Equal(0, pages);
            // Accepting prints both pages as two jobs.
            AssertPrints(2, () => ExportTests.Answering(DialogResult.OK, () => Assert.Equal(DialogResult.OK, view.Print())));
            Assert.Equal(2, pages);
        });
    }
}
