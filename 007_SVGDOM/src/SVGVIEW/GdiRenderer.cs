/*
 * Renders SVG DOM elements with GDI+. Callers set Graphics first; Render then casts the element or
 * document to the concrete CSVG type and calls OnDraw with that Graphics. GetRenderer returns a
 * new renderer with nothing set.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using SVGDOM;

namespace SVGVIEW
{
    public class GdiRenderer : ISvgRenderer
    {
        private Graphics graphics;
        private SvgWindow window;
        private Bitmap rasterImage;

        public GdiRenderer()
        {
        }

        public Graphics Graphics
        {
            set
            {
                this.graphics = value;
            }
            get
            {
                return graphics;
            }
        }
        public SvgWindow Window
        {
            set
            {
                this.window = value;
            }
            get
            {
                return window;
            }
        }
        public Bitmap RasterImage
        {
            get
            {
                return this.rasterImage;
            }
        }
        public ISvgRenderer GetRenderer()
        {
            return new GdiRenderer();
        }

        public void Render(ISvgElement node)
        {
			CSVGElement elem = (CSVGElement)node;
			elem.OnDraw(this.graphics);
        }

        /// <summary>
        /// Only the root element's OnDraw is called here. A document that is not a CSVGDocument
        /// throws InvalidCastException.
        /// </summary>
        public void Render(ISvgDocument node)
        {
            CSVGSVGElement root = (CSVGSVGElement)((CSVGDocument)node).rootElement;
            root.OnDraw(this.graphics);
        }
    }
}
