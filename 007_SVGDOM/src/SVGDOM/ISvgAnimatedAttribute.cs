namespace SVGDOM
{
	/// <summary>
	/// Hooks that keep base and animated values in step as attributes load and change; both
	/// handlers report whether the value given is the base value.
	/// </summary>
	public interface ISvgAnimatedAttribute
	{
		/// <summary>
		/// When an element has the base value defined, this
		/// function copies the base value to animated one. 
		/// This can happen when an animation on the element is specified and is not yet active.
		/// </summary>
		void ResetAnimatedValue();

		/// <summary>
		/// Handles the load node.
		/// </summary>
		/// <param name="attributeValue">The attribute value.</param>
		/// <returns>true, if the value is base value</returns>
		bool HandleLoadNode(string attributeValue);

		/// <summary>
		/// Determines whether the specified <paramref name="attributeValue"/> is base value.
		/// You can use this method to implement how the node change event should occur or disable it
		/// </summary>
		/// <param name="attributeValue">The attribute value.</param>
		/// <returns>
		/// 	<c>true</c> if the specified <paramref name="attributeValue"/>; otherwise, <c>false</c>.
		/// </returns>
		bool HandleNodeChange(string attributeValue);
	}
}
