using SVGDOM.Extended;
using DOM;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgTextContentElement.
	/// </summary>
	public interface ISvgTextContentElement:ISvgElement,IElement,INode,IXmlElement,IXmlNode,
		ISvgTests,ISvgLangSpace,ISvgExternalResourcesRequired,ISvgStylable,MouseEvents
	{
		#region Properties
		/// <summary>
		/// Get the text length adjust.
		/// </summary>
		ISvgAnimatedEnumeration lengthAdjust{get;}
		/// <summary>
		/// Get the text length.
		/// </summary>
		ISvgAnimatedLength textLength{get;}
		#endregion

		#region Methods
		/// <summary>
		/// Get the character at the character index.
		/// </summary>
		/// <param name="charnum">Character offset.</param>
		/// <returns>Character at the offset.</returns>
		char getChar(ulong charnum);
		/// <summary>
		/// Get the character at the specified x/y value.
		/// </summary>
		/// <param name="point">Point to check.</param>
		/// <returns>Character offset at that point else -1.</returns>
		long getCharNumAtPosition(ISvgPoint point);
		/// <summary>
		/// Get the computed text length.
		/// </summary>
		/// <returns>Computed text length.</returns>
		float getComputedTextLength();
		/// <summary>
		/// Get the x/y where the character would end at.
		/// </summary>
		/// <param name="charnum">Character offset.</param>
		/// <returns>Point next to the character offset.</returns>
		ISvgPoint getEndPositionOfChar(ulong charnum);
		/// <summary>
		/// Get the boundary box where the character will occupy.
		/// </summary>
		/// <param name="charnum">Character offset.</param>
		/// <returns>Boundary box of the character.</returns>
		ISvgRect getExtentOfChar(ulong charnum);
		/// <summary>
		/// Get the number of available characters in hte text string.
		/// </summary>
		/// <returns>Number of available characters.</returns>
		long getNumberOfChars();
		/// <summary>
		/// Get the rotation value of the character.
		/// </summary>
		/// <param name="charnum">Character offset.</param>
		/// <returns>Angle rotation relative to normal text of the character.</returns>
		float getRotationOfChar(ulong charnum);
		/// <summary>
		/// Get the x/y where the character will start.
		/// </summary>
		/// <param name="charnum">Character offset.</param>
		/// <returns>Point where the character is.</returns>
		ISvgPoint getStartPositionOfChar(ulong charnum);
		/// <summary>
		/// Get the length of characters;
		/// </summary>
		/// <param name="charnum">Character offset.</param>
		/// <param name="nchars">Number of characters.</param>
		/// <returns>Length of the characters.</returns>
		float getSubStringLength(ulong charnum,ulong nchars);
		/// <summary>
		/// Select a substring.
		/// </summary>
		/// <param name="charnum">Character offset.</param>
		/// <param name="nchars">Number of characters.</param>
		void selectSubString(ulong charnum,ulong nchars);
		#endregion
	}
}
