using System;

namespace SVGVIEW
{
	/// <summary>
	/// Delegate for setting user data.
	/// </summary>
	public delegate void SetUserDataEventHandler(Object ob);
}
