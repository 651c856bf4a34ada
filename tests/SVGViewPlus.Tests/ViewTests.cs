/*
 * Drives a shown SVGViewControl through LiveView. Every call into the view or its DOM goes through
 * live.Run, which returns the delegate's result, and painted output is polled with
 * LiveView.WaitFor rather than read at once. The tests cover the zoom history behind ZoomIn,
 * ZoomOut, OriginalView and the context menu, drag-to-zoom, hit testing and the coordinate
 * mappings, and the no-ops after a failed load. They also cover repainting on DOM changes and the
 * DOM interfaces. Without a header, the original view box is 0 0 200 200, one unit per pixel.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;
using DOM;
using SVGDOM;
using SVGDOM.Extended;
using Xunit;

// Zoom, the pointer and the live DOM of a shown SVGViewControl.
[Collection("Screen")]
public class ViewTests
{
    /// <summary>
    /// A 20 by 20 red square at the origin, so (10, 10) is red and (30, 30) stays background at the
    /// original scale.
    /// </summary>
    const string Square = "<rect x='0' y='0' width='20' height='20' fill='red'/>";

    static RectangleF ViewBox(LiveView live)
    {
        // Copies the animated view box into a RectangleF inside Run, so the caller gets plain
        // numbers.
        return live.Run(() => { ISvgRect r = live.View.SVGDocument.rootElement.viewBox.animVal; return new RectangleF(r.x, r.y, r.width, r.height); });
    }

    static bool IsRed(Color c) { return c.R > 180 && c.G < 90 && c.B < 90; }

    [Fact]
    public void ZoomInAndTheMenusZoomOutChangeTheViewBoxAndRaiseZoom()
    {
        using (LiveView live = new LiveView(Square))
        {
            List<RectangleF> zooms = new List<RectangleF>();
            // Records each view box the Zoom event reports, in order.
            live.Run(() => live.View.Zoom += r => zooms.Add(r));
            Assert.True(LiveView.WaitFor(() => IsRed(live.Pixel(10, 10))), "nothing painted");
            Assert.False(IsRed(live.Pixel(30, 30)));

            // Halving the view box to 100 units doubles the scale, so the 20-unit square now
            // covers 40 pixels and (30, 30) turns red.
            live.Run(() => live.View.ZoomIn(0, 0, 100, 100));
            Assert.Equal(new RectangleF(0, 0, 100, 100), ViewBox(live));
            Assert.Equal(new RectangleF(0, 0, 100, 100), zooms[0]);
            Assert.True(LiveView.WaitFor(() => IsRed(live.Pixel(30, 30))), "the zoom was not painted");

            // The menu order matters below: item 1 is Zoom Out and item 2 is Reload.
            Assert.Equal(new[] { "Original View", "Zoom Out", "Reload", "View Source" },
                live.Run(() => Array.ConvertAll(new[] { 0, 1, 2, 3 }, i => live.View.ContextMenu.MenuItems[i].Text)));
            live.Run(() => live.View.ContextMenu.MenuItems[1].PerformClick());
            Assert.Equal(new RectangleF(0, 0, 200, 200), ViewBox(live));
            Assert.Equal(new RectangleF(0, 0, 200, 200), zooms[1]);
            Assert.True(LiveView.WaitFor(() => !IsRed(live.Pixel(30, 30))), "the zoom out was not painted");
        }
    }

    [Fact]
    public void ZoomOutPopsEachZoomInThenStaysOnTheOriginalViewAndOriginalViewForgetsThem()
    {
        using (LiveView live = new LiveView(Square))
        {
            // Zoom-outs undo zoom-ins one at a time, so after two zoom-ins one ZoomOut returns to
            // 0 0 100 100. With nothing left to undo, ZoomOut stays at the original box, and
            // OriginalView forgets all earlier zoom-ins.
            live.Run(() => { live.View.ZoomIn(0, 0, 100, 100); live.View.ZoomIn(10, 10, 50, 50); live.View.ZoomOut(); });
            Assert.Equal(new RectangleF(0, 0, 100, 100), ViewBox(live));
            live.Run(() => { live.View.ZoomOut(); live.View.ZoomOut(); });
            Assert.Equal(new RectangleF(0, 0, 200, 200), ViewBox(live));

            live.Run(() => { live.View.ZoomIn(0, 0, 100, 100); live.View.OriginalView(); });
            Assert.Equal(new RectangleF(0, 0, 200, 200), ViewBox(live));
            live.Run(() => live.View.ZoomOut());
            Assert.Equal(new RectangleF(0, 0, 200, 200), ViewBox(live));
        }
    }

    [Fact]
    public void DraggingABoxZoomsToItButAShortDragIsAClick()
    {
        using (LiveView live = new LiveView(Square))
        {
            // A 4-pixel drag counts as a click and leaves the view alone. The drag from (50, 50)
            // to (150, 100) becomes the box 50, 50, 100 by 50, since at the original scale one
            // pixel is one unit.
            live.Run(() => { live.View.Down(4, 4); live.View.Move(8, 8); live.View.Up(8, 8); });
            Assert.Equal(new RectangleF(0, 0, 200, 200), ViewBox(live));
            live.Run(() => { live.View.Down(50, 50); live.View.Move(150, 100); live.View.Up(150, 100); });
            RectangleF box = ViewBox(live);
            // Precision 0 compares the values rounded to whole numbers.
            Assert.Equal(50, box.X, 0);
            Assert.Equal(50, box.Y, 0);
            Assert.Equal(100, box.Width, 0);
            Assert.Equal(50, box.Height, 0);
        }
    }

    [Fact]
    public void ADocumentThatDisablesZoomHidesTheZoomMenusAndIgnoresDrags()
    {
        using (LiveView live = new LiveView(Square, "width='200' height='200' zoomAndPan='disable'"))
        {
            // zoomAndPan='disable' hides items 1 and 2 of the context menu, and a drag changes
            // nothing.
            Assert.False(live.Run(() => live.View.ContextMenu.MenuItems[1].Visible));
            Assert.False(live.Run(() => live.View.ContextMenu.MenuItems[2].Visible));
            live.Run(() => { live.View.Down(50, 50); live.View.Move(150, 150); live.View.Up(150, 150); });
            Assert.Equal(new RectangleF(0, 0, 200, 200), ViewBox(live));
        }
    }

    // The drawing is 100 units wide in a 200 pixel control: one unit is two pixels.
    const string Target = "<rect id='r' x='50' y='50' width='40' height='20' fill='red'/>";
    const string Scaled = "width='100' height='100' viewBox='0 0 100 100'";

    [Fact]
    public void AClickReachesTheElementUnderThePointerAndTheHitTestAndMappingsAgree()
    {
        using (LiveView live = new LiveView(Target, Scaled))
        {
            List<string> clicks = new List<string>();
            live.Run(() =>
            {
                MouseEvents rect = (MouseEvents)live.View.SVGDocument.getElementById("r");
                rect.MouseClick += (e, a) => clicks.Add("rect " + e.GetAttribute("id"));
                ((MouseEvents)live.View.SVGDocument.rootElement).MouseClick += (e, a) => clicks.Add("root " + (e == null ? "none" : e.GetAttribute("id")));
            });
            // The rect spans units 50..90 by 50..70, which is pixels 100..180 by 100..140. So
            // (140, 120) is on it, and (20, 20), unit (10, 10), is on nothing.
            Assert.True(LiveView.WaitFor(() => IsRed(live.Pixel(140, 120))), "nothing painted");
            live.Run(() => { live.View.Move(140, 120); live.View.Click(); live.View.Move(20, 20); live.View.Click(); });
            // The root's handler runs for every click and before the element's own handler. It
            // gets the element under the pointer, or null over empty space, which gives root r,
            // rect r, root none.
            Assert.Equal(new[] { "root r", "rect r", "root none" }, clicks);

            PointF svg = live.Run(() => live.View.ClientToSvg(new Point(140, 120)));
            // ClientToSvg halves pixel coordinates here, so (140, 120) gives (70, 60), and
            // SVGToClient doubles them back.
            Assert.Equal(70, svg.X, 0);
            Assert.Equal(60, svg.Y, 0);
            Assert.Equal("r", live.Run(() => live.View.NodeAt(svg)).GetAttribute("id"));
            Assert.Null(live.Run(() => live.View.NodeAt(new PointF(10, 10))));
            PointF client = live.Run(() => live.View.SVGToClient(70, 60));
            Assert.InRange(client.X, 139, 141.5);
            Assert.InRange(client.Y, 119, 121.5);

            // Half a unit of stroke on each side widens the rect to 49.5..90.5 units, which is
            // 99..181 pixels, or 81 wide. Its height is 21 units, or 42 pixels.
            RectangleF position = live.Run(() => live.View.GetElementControlPosition(live.View.SVGDocument.getElementById("r") as ISvgElement));
            // The box takes in the stroke, one unit wide by default.
            Assert.InRange(position.X, 98, 101.5);
            Assert.InRange(position.Y, 98, 101.5);
            Assert.InRange(position.Width, 81, 83);
            Assert.InRange(position.Height, 41, 43);
        }
    }

    [Fact]
    public void AfterADocumentFailsToLoadThePointerZoomHitTestAndMappingsDoNothing()
    {
        // The unclosed rect makes loading fail and leaves an error text. Afterwards, pointer input
        // and zoom calls must not throw, NodeAt gives null and both mappings give PointF.Empty.
        using (LiveView live = new LiveView("<rect"))
        {
            Assert.NotEmpty(live.Run(() => live.View.GetLastError()));
            live.Run(() => { live.View.Move(10, 10); live.View.Down(10, 10); live.View.Move(90, 90); live.View.Up(90, 90); live.View.Click(); live.View.Wheel(120); });
            live.Run(() => { live.View.ZoomIn(0, 0, 10, 10); live.View.ZoomOut(); });
            Assert.Null(live.Run(() => live.View.NodeAt(new PointF(10, 10))));
            Assert.Equal(PointF.Empty, live.Run(() => live.View.ClientToSvg(new Point(10, 10))));
            Assert.Equal(PointF.Empty, live.Run(() => live.View.SVGToClient(10, 10)));
        }
    }

    [Fact]
    public void ElementsAddedChangedAndRemovedThroughTheDocumentAreRepainted()
    {
        using (LiveView live = new LiveView(""))
        {
            // An empty drawing paints a light background, so a high green channel at (50, 50)
            // shows the first paint has happened.
            Assert.True(LiveView.WaitFor(() => live.Pixel(50, 50).G > 200), "nothing painted");
            IElement rect = live.Run(() =>
            {
                ISvgDocument doc = live.View.SVGDocument;
                // The element is created by name alone, yet once appended to the root it is
                // painted like a parsed rect at 40..60.
                IElement r = doc.createElement("rect");
                r.setAttribute("x", "40");
                r.setAttribute("y", "40");
                r.setAttribute("width", "20");
                r.setAttribute("height", "20");
                r.setAttribute("fill", "red");
                doc.rootElement.appendChild(r);
                return r;
            });
            Assert.True(LiveView.WaitFor(() => IsRed(live.Pixel(50, 50))), "the new element was not painted");
            // Setting x to 100 puts the rect on 100..120, so (110, 50) turns red and (50, 50)
            // clears.
            live.Run(() => rect.setAttribute("x", "100"));
            Assert.True(LiveView.WaitFor(() => IsRed(live.Pixel(110, 50)) && !IsRed(live.Pixel(50, 50))), "the change was not painted");
            live.Run(() => live.View.SVGDocument.rootElement.removeChild(rect));
            Assert.True(LiveView.WaitFor(() => !IsRed(live.Pixel(110, 50))), "the removal was not painted");
        }
    }

    [Fact]
    public void TheDocumentIsWalkedThroughTheDomInterfaces()
    {
        using (LiveView live = new LiveView(Square + "text"))
        {
            object[] seen = live.Run(() =>
            {
                ISvgDocument doc = live.View.SVGDocument;
                // The document's first child is the svg element itself. Lengths come back as
                // ulong, hence 1ul in the expected array.
                INode svg = doc.childNodes.item(0);
                return new object[] { doc.hasAttributes(), doc.getElementsByTagName("rect").length,
                    doc.rootElement.getElementsByTagName("rect").length, doc.rootElement.lastChild.hasAttributes(),
                    svg.nodeName, svg.parentNode.parentNode, svg.lastChild.nextSibling, svg.firstChild.previousSibling };
            });
            // The text node has no attributes, and walking off the tree gives null.
            Assert.Equal(new object[] { false, 1ul, 1ul, false, "svg", null, null, null }, seen);
        }
    }

    [Fact]
    public void NodeListsAttributeMapsSplitTextAndNewDocumentsWorkThroughTheDomInterfaces()
    {
        using (LiveView live = new LiveView("<g id='g' xmlns:n='urn:n' n:a='1' a='2'><rect/>text</g><polygon id='p' points='0 0 10 0 10 10'/>"))
        {
            object[] seen = live.Run(() =>
            {
                ISvgDocument doc = live.View.SVGDocument;
                IElement g = doc.getElementById("g");
                IText text = (IText)g.lastChild;
                // splitText(2) leaves "te" in the node and inserts "xt" after it, so g then has
                // three children: the rect, "te" and "xt".
                IText rest = text.splitText(2);
                // The map keeps n:a (value 1) apart from the plain a (value 2). Lookup and removal
                // by namespace touch only n:a, so getAttribute("a") still reads 2, and the absent
                // b gives null.
                INamedNodeMap attributes = g.attributes;
                // The qualified name keeps its prefix in nodeName, with urn:y as the namespace.
                IDocument created = doc.implementation.createDocument("urn:y", "y:root", null);
                IText createdText = (IText)created.documentElement.appendChild(created.createTextNode("ab"));
                doc.getElementById("p").setAttribute("points", "0 0 20 0 20 20");
                ISvgPolygonElement polygon = (ISvgPolygonElement)doc.getElementById("p");
                // An attribute made by the new document belongs to it, and setting its value gives
                // it one child node.
                Attr valued = created.createAttribute("b");
                valued.value = "v";
                return new object[] { g.childNodes.length, text.childNodes.length, doc.createProcessingInstruction("t", "d").childNodes.length,
                    g.getElementsByTagNameNS("http://www.w3.org/2000/svg", "rect").length, text.data, rest.data, rest.parentNode == g,
                    attributes.getNamedItem("b"), attributes.getNamedItemNS("urn:n", "a").nodeValue, attributes.removeNamedItemNS("urn:n", "a").nodeValue,
                    g.getAttribute("a"), created.documentElement.nodeName, created.documentElement.namespaceURI, valued.ownerDocument == created, valued.childNodes.length,
                    createdText.splitText(1).data, polygon.points.getItem(1).x, polygon.animatedPoints.getItem(1).x };
            });
            // The split-off text is the sibling in the tree; the base points stay for a reset.
            Assert.Equal(new object[] { 3ul, 0ul, 0ul, 1ul, "te", "xt", true, null, "1", "1", "2", "y:root", "urn:y", true, 1ul, "b", 10f, 20f }, seen);
        }
    }

    [Fact]
    public void AChangedLengthWithAUnitReshapesTheClipPathThatUsesIt()
    {
        using (LiveView live = new LiveView("<clipPath id='c'><ellipse id='e' cx='50' cy='50' rx='25' ry='25'/></clipPath>" +
            "<g clip-path='url(#c)'><rect width='200' height='200' fill='red'/></g>"))
        {
            Assert.True(LiveView.WaitFor(() => IsRed(live.Pixel(50, 50)) && !IsRed(live.Pixel(90, 50))), "the clip was not painted");
            // The clip ellipse first spans x 25..75 on y 50, so (90, 50) is clipped. An rx of 45px
            // widens it to 5..95 and takes (90, 50) in, so the unit must be read and the clip
            // rebuilt.
            live.Run(() => live.View.SVGDocument.getElementById("e").setAttribute("rx", "45px"));
            Assert.True(LiveView.WaitFor(() => IsRed(live.Pixel(90, 50))), "the clip did not follow the change");
        }
    }

    [Fact]
    public void AHorizontalLineAndAUseMovedByXAreHitWhereTheyArePainted()
    {
        using (LiveView live = new LiveView("<line id='l' x1='10' y1='20' x2='90' y2='20' stroke='red' stroke-width='4'/>" +
            "<defs><rect id='r' width='20' height='20' fill='red'/></defs><use id='u' xlink:href='#r' x='100' y='100'/>",
            "xmlns:xlink='http://www.w3.org/1999/xlink' width='200' height='200'"))
        {
            // NodeAt takes SVG units, one per pixel here. The line has no height of its own, so
            // the hit at y 21 comes from its 4-unit stroke over y 18..22. The use's x and y place
            // the referenced rect at 100..120, and the hit reports the use itself.
            Assert.Equal("l", live.Run(() => live.View.NodeAt(new PointF(50, 21)))?.GetAttribute("id"));
            Assert.Equal("u", live.Run(() => live.View.NodeAt(new PointF(110, 110)))?.GetAttribute("id"));
            Assert.Null(live.Run(() => live.View.NodeAt(new PointF(10, 10))));
        }
    }
}
