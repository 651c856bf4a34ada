/*
 * Renderer contract with a read-write SvgWindow and Render overloads for a single element or a
 * whole document.
 */
namespace SVGDOM
{	

	public interface ISvgRenderer
	{		
		ISvgRenderer GetRenderer();
		SvgWindow Window
		{
			get;
			set;
		}
		void Render(ISvgElement node);
		void Render(ISvgDocument node);
		
	}
}
