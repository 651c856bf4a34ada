using System.Drawing;

namespace SVGVIEW
{
	/// <summary>
	/// Summary description for PrintEventArgs.
	/// </summary>
	public delegate void PrintEventHandler(Graphics graphics);
}
