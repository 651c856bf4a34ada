namespace SVGDOM
{
	/// <summary>
	/// One entry of CSVGAnimatedAttibuteContainer: an attribute name and its animated value.
	/// </summary>
	public class AnimatedAttributeEntry
	{
		public string m_AttributeName;
		public object m_AnimatedAttibute;
	}
}
