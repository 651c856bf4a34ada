namespace SVGDOM
{
	/// <summary>
	/// Values of the viewer's SecurityLevel. 0, the default, is the protected level: scripts run
	/// with their permissions cut down, and assembly calls are refused.
	/// </summary>
	internal static class SecurityLevel
	{
		/// <summary>
		/// Assembly calls may load and run their assembly.
		/// </summary>
		internal const long Unlimited = 1;
	}
}
