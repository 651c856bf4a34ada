/*
 * Parses SVG presentation attributes and the inline style attribute into typed values, then
 * answers computed-style queries for an element by walking up the parent chain.
 * LoadSVGElementFromXMLNode handles the initial load and LoadValueOnNodeChange handles later
 * edits. Both split style text into name/value pairs and pass each to LoadValues, which sets bits
 * in a flag word and stores a converted object in a Hashtable keyed by cssPropertyType. There are
 * two flag/table pairs, one for the style attribute and one for separate presentation attributes,
 * and GetProperty checks the style pair first. The ISvgQuickStylable getters read GetProperty,
 * then ask the nearest stylable ParentNode, then return a fixed default.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;

namespace SVGDOM
{
	internal class CSVGStylableObject:CSVGElement,ISvgStylable,Extended.ISvgQuickStylable
	{
		/// <summary>
		/// Set by SetFill when the fill is "currentColor". The Fill getter then returns
		/// runtimeCurrentColor instead of any stored value.
		/// </summary>
		private bool _bFillUsesCurrentColor;
		private bool _bStopUsesCurrentColor;
		private bool _bStrokeUsesCurrentColor;
		/// <summary>
		/// Set when a fill or stop-color value is a url(...) reference. The Fill getter can also
		/// switch it on when it inherits from a parent that uses a special brush.
		/// </summary>
		private bool _bUseSpecialBrush;
		private bool _bUseSpecialClipPath;
		private bool _bUseSpecialPen;
		/// <summary>
		/// Flag word and table for values given as separate presentation attributes, such as
		/// fill="red". A type counts as present only when every bit of its enum value is set in the
		/// flag.
		/// </summary>
		protected ulong _cssPropertyBitFlag;
		protected Hashtable _cssPropertyHashTable;
		/// <summary>
		/// Flag word and table for declarations parsed out of the style attribute. GetProperty
		/// checks this pair before the presentation pair, so a style declaration wins when both are
		/// set.
		/// </summary>
		private ulong _cssStylePropertyBitFlag;
		private Hashtable _cssStylePropertyHashTable;
		private Color _currentColor;
		private string _sSpecialBrushID;
		private string _sSpecialPenID;
		private string _sSpecialClipPathID;
		/// <summary>
		/// Static and shared by every instance. Fill and Stroke return it when their value is
		/// "currentColor", so it must be assigned before those getters are read.
		/// </summary>
		static internal Color runtimeCurrentColor = Color.Empty;

		// Utility fuction: given a css keyword translate it to the internal enumerated type.
		static internal cssPropertyType CSSProperyTypeFromString(string propertyType)
		{
			// Matching is exact and case-sensitive. Any other name yields
			// CSS_PROPERTY_UNSPECIFIED, including names that GetStyleType does know such as
			// "flood-color". LoadValues and RemoveCSSProperty treat that result as not a CSS
			// property.
			switch(propertyType)
			{
				case "fill": return cssPropertyType.CSS_PROPERTY_FILL;
				case "clip-path"			: return cssPropertyType.CSS_PROPERTY_CLIP_PATH;
				case "stroke"				: return cssPropertyType.CSS_PROPERTY_STROKE;
				case "stroke-width"			: return cssPropertyType.CSS_PROPERTY_STROKE_WIDTH;
				case "opacity"				: return cssPropertyType.CSS_PROPERTY_OPACITY;
				case "font-size"			: return cssPropertyType.CSS_PROPERTY_FONT_SIZE;
				case "font-family"			: return cssPropertyType.CSS_PROPERTY_FONT_FAMILY;
				case "text-decoration"		: return cssPropertyType.CSS_PROPERTY_TEXT_DECORATION;
				case "font-style"			: return cssPropertyType.CSS_PROPERTY_FONT_STYLE;
				case "font-weight"			: return cssPropertyType.CSS_PROPERTY_FONT_WEIGHT;
				case "stop-color"			: return cssPropertyType.CSS_PROPERTY_STOP_COLOR;
				case "text-anchor"			: return cssPropertyType.CSS_PROPERTY_TEXT_ANCHOR;
				case "fill-opacity"			: return cssPropertyType.CSS_PROPERTY_FILL_OPACITY;
				case "stroke-opacity"		: return cssPropertyType.CSS_PROPERTY_STROKE_OPACITY;
				case "stop-opacity"			: return cssPropertyType.CSS_PROPERTY_STOP_OPACITY;
				case "glyph-orientation-vertical" : return cssPropertyType.CSS_PROPERTY_GLYPH_ORIENTATION_VERTICAL;
				case "cursor"				: return cssPropertyType.CSS_PROPERTY_CURSOR;
				case "color"				: return cssPropertyType.CSS_PROPERTY_COLOR;
				case "stroke-linejoin"		: return cssPropertyType.CSS_PROPERTY_STROKE_LINEJOIN;
				case "stroke-linecap"		: return cssPropertyType.CSS_PROPERTY_STROKE_LINECAP;
				case "stroke-miterlimit"	: return cssPropertyType.CSS_PROPERTY_STROKE_MITERLIMIT;
				case "visibility"			: return cssPropertyType.CSS_PROPERTY_VISIBILITY;
				case "stroke-dasharray"		: return cssPropertyType.CSS_PROPERTY_STROKE_DASHARRAY;
				case "stroke-dashoffset"	: return cssPropertyType.CSS_PROPERTY_STROKE_DASHOFFSET;
				case "display"				: return cssPropertyType.CSS_PROPERTY_DISPLAY;
			}
			return cssPropertyType.CSS_PROPERTY_UNSPECIFIED;
		}
		
		/// <summary>
		/// Reads only the style-attribute table and ignores presentation attributes, unlike
		/// GetProperty.
		/// </summary>
		internal object GetCSSProperty(cssPropertyType cssType)
		{
			if (HaveCSSStyle(cssType))
			{
				return _cssStylePropertyHashTable[cssType];
			}
			return null;
		}

		/// <summary>
		/// Both tables start empty and both flag words start at zero, so no property reads as
		/// present until a Load method runs.
		/// </summary>
		public CSVGStylableObject(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc):base(prefix,localName,namespaceURI,doc)
		{
			_cssPropertyHashTable = new Hashtable();
			_cssStylePropertyHashTable = new Hashtable();

			_bUseSpecialBrush = false;
			_bUseSpecialPen = false;
			_currentColor = Color.Empty;
		}

		/// <summary>
		/// Builds a new wrapper on every read, with animVal copied from the class attribute.
		/// </summary>
		public ISvgAnimatedString ClassName
		{
			get
			{
				CSVGAnimatedString retAnimatedString = new CSVGAnimatedString();
				retAnimatedString.animVal = GetAttribute("class");
				return retAnimatedString; 
			}
		}


		public string className
		{
			get
			{
				return GetAttribute("class");
			}
			set
			{
				SetAttribute("class", value);
			}
		}

		public ICssStyleDeclaration style
		{
			get
			{
				return Style;
			}
		}

		public ICssValue GetPresentationAttribute(string name)
		{
			return null;
		}

		/// <summary>
		/// Returns this element's own value only, with no inheritance. The style table wins over
		/// the presentation table. The bit test and the table lookup are separate steps, so a set
		/// bit with no stored entry also returns null through the Hashtable indexer.
		/// </summary>
		public object GetProperty(cssPropertyType cssType)
		{
			if (HaveCSSStyle(cssType))
			{
				return _cssStylePropertyHashTable[cssType];
			}
			if (HaveCSSProperty(cssType))
			{
				return _cssPropertyHashTable[cssType];
			}
			return null;
		}

		/// <summary>
		/// Maps an attribute name to the CLR type its value converts to; for example,
		/// "stroke-width" gives float and "points" gives PointF[]. Names with no case here, such as
		/// "stroke-dasharray", return null. "flood-color", "flood-opacity", "font-size-adjust",
		/// "font-stretch" and "points" appear only here and not in CSSProperyTypeFromString.
		/// </summary>
		internal static Type GetStyleType(string attributeName)
		{
		switch(attributeName)
		{
			case "fill"				: return typeof(Color);
			case "stroke"			: return typeof(Color);
			case "flood-color"		: return typeof(Color);
			case "flood-opacity"	: return typeof(float);
			case "opacity"			: return typeof(float);
			case "color"			: return typeof(Color);
			case "fill-opacity"		: return typeof(float);
			case "font-size"		: return typeof(float);
			case "font-size-adjust"	: return typeof(float);
			case "font-stretch"		: return typeof(float);
			case "points"			: return typeof(PointF[]);
			case "stop-color"		: return typeof(Color);
			case "stop-opacity"		: return typeof(float);
			case "stroke-opacity"	: return typeof(float);
			case "stroke-width"	    : return typeof(float);
		}
			return null;
		}

		/// <summary>
		/// Replaces any existing entry for the key. Hashtable.Add throws ArgumentException when the
		/// key is already present, which is why the entry is removed first.
		/// </summary>
		protected void HashTableAdd(Hashtable hashTable, cssPropertyType cssType, object obj)
		{
			if (hashTable.ContainsKey(cssType))
			{
				hashTable.Remove(cssType);
			}
			hashTable.Add(cssType, obj);
		}

		public bool HasProperty(cssPropertyType cssType)
		{
			// Checks only this element's own flags in both pairs; parents are not consulted.
			return HaveCSSStyle(cssType)|| HaveCSSProperty(cssType);
		}

		/// <summary>
		/// True only when every bit of cssType's value is set in _cssPropertyBitFlag. For a
		/// single-bit enum value this is a plain membership test.
		/// </summary>
		private bool HaveCSSProperty(cssPropertyType cssType)
		{
			return 
				((ulong)cssType == ((ulong)_cssPropertyBitFlag & (ulong)cssType));
		}

		private bool HaveCSSStyle(cssPropertyType cssType)
		{
			return 
				((ulong)cssType == ((ulong)_cssStylePropertyBitFlag & (ulong)cssType));
		}

		/// <summary>
		/// Routes one declaration into the style-attribute pair. LoadValueOnNodeChange calls it for
		/// each declaration of a changed style attribute.
		/// </summary>
		internal bool LoadCSSValueOnNodeChange(string attributeName, string attributeValue)
		{
			return LoadValues(attributeName, attributeValue, ref _cssStylePropertyBitFlag, _cssStylePropertyHashTable);
		}

		/// <summary>
		/// Loads one XML attribute during the initial parse. "style" is split into declarations
		/// stored in the style pair, and any other name goes to the presentation pair. Any
		/// exception, such as a FormatException from a bad number, returns SVGResult.Exception, but
		/// declarations parsed before the failure stay stored.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				switch(attrName)
				{
					case "style":
					{
						string[] strList;
						// Newlines become spaces so a declaration that wraps across lines keeps
						// its words separated.
						attrValue = attrValue.Replace('\n', ' ');
						// For example, "fill:red; stroke: blue" splits into "fill:red" and "
						// stroke: blue", and each is then split on ':' and trimmed to
						// ("fill","red") and ("stroke","blue"). Pieces with no colon, such as the
						// empty text after a trailing ';', are skipped.
						strList = attrValue.Split(';');
				
						for (int i=0; i<strList.Length; i++)
						{
							if (strList[i].IndexOf(':')!=-1)
							{
								string[] strSubList = strList[i].Split(':');
								this.LoadValues(strSubList[0].Trim(), strSubList[1].Trim(), ref _cssStylePropertyBitFlag, _cssStylePropertyHashTable);
							}
						}
						break;
					}
					
					default:
					{
						bool bHasFoundStyle = LoadValues(attrName, attrValue, ref _cssPropertyBitFlag, _cssPropertyHashTable);

						// LoadValues also returns true for unknown names, so the name is tested
						// again here. Both "width" (unknown) and "glyph-orientation-vertical"
						// (recognised but with no case in LoadValues) end up in the base loader.
						if(!bHasFoundStyle || CSSProperyTypeFromString(attrName) == cssPropertyType.CSS_PROPERTY_UNSPECIFIED)return base.LoadSVGElementFromXMLNode(attrName, attrValue);
						
						break;
					}
				}
			}
			catch(Exception)
			{
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}

		/// <summary>
		/// Handles a later edit of one attribute. The base handler always runs first. A style value
		/// then refills the style pair one declaration at a time, and any other name goes to the
		/// presentation pair.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);

			if (attributeName =="style")
			{
				string[] strList;
				attributeValue = attributeValue.Replace('\n', ' ');
				strList = attributeValue.Split(';');
				
				for (int i=0; i<strList.Length; i++)
				{
					if (strList[i].IndexOf(':')!=-1)
					{
						string[] strSubList = strList[i].Split(':');
						this.LoadCSSValueOnNodeChange(strSubList[0].Trim(), strSubList[1].Trim());
					}
				}
			}
			else
			{
				return LoadValues(attributeName, attributeValue, ref _cssPropertyBitFlag, _cssPropertyHashTable);
			}
			// The style branch returns true whatever each LoadCSSValueOnNodeChange call returned.
			return true;
		}

		/// <summary>
		/// Maps one CSS name and value into the given table and flag. Returns false only for a
		/// recognised name with no case below; unrecognised names return true as well, so
		/// LoadSVGElementFromXMLNode checks the name itself before treating it as handled.
		/// </summary>
		protected bool LoadValues(string attributeName, string attributeValue, ref ulong propertyBitFlag, Hashtable hashTable)
		{
			cssPropertyType tmpCSSPropertyType= CSSProperyTypeFromString(attributeName);
			if (tmpCSSPropertyType != cssPropertyType.CSS_PROPERTY_UNSPECIFIED)
			{
				//Bitmask for CSS flags
				if (attributeValue != null)
				{
					// A non-empty value adds the type's bits if they are not all present, and an
					// empty or null value subtracts them only if they are all present. These
					// guards stop the flag from being changed twice for the same type. An empty
					// value still reaches the switch below, so fill="" stores Color.Empty with the
					// fill bit off.
					if (attributeValue.Length>0)
					{
						if ((ulong)tmpCSSPropertyType != ((ulong)propertyBitFlag & (ulong)tmpCSSPropertyType) )
						{
							propertyBitFlag += (ulong)tmpCSSPropertyType;
						}
					}
					else if ((ulong)tmpCSSPropertyType == ((ulong)propertyBitFlag & (ulong)tmpCSSPropertyType))
					{
						propertyBitFlag -= (ulong)tmpCSSPropertyType;
					}
				}
				else if ((ulong)tmpCSSPropertyType == ((ulong)propertyBitFlag & (ulong)tmpCSSPropertyType))
				{
					propertyBitFlag -= (ulong)tmpCSSPropertyType;
				}
				
				// Each case converts the text to the type the matching getter casts to. When a
				// keyword switch meets an unlisted word, nothing is stored even though the bit was
				// set above, so the getter finds null and inherits.
				switch(tmpCSSPropertyType)
				{
					case cssPropertyType.CSS_PROPERTY_CLIP_PATH:
					{
						// SetClipPath returns null on every path, so the entry is null. The
						// clip-path reference is kept only in _sSpecialClipPathID and
						// _bUseSpecialClipPath.
						HashTableAdd(hashTable, tmpCSSPropertyType, this.SetClipPath(attributeValue));
					}break;
					case cssPropertyType.CSS_PROPERTY_DISPLAY:
					{
						// Only "none" hides the element. Every other value, such as "inline" or
						// "block", stores VISIBILITY_INHERIT, which the Display getter resolves
						// through the parent.
						if (attributeValue =="none")
						{
							HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_DISPLAY, objectVisibilityType.VISIBILITY_HIDDEN);
						}
						else
						{
							HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_DISPLAY, objectVisibilityType.VISIBILITY_INHERIT);
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_FILL:
					{
						HashTableAdd(hashTable, tmpCSSPropertyType, this.SetFill(attributeValue));
					}break;
					case cssPropertyType.CSS_PROPERTY_FILL_OPACITY:
					{
						// Uses the invariant culture so "0.5" parses the same under any thread
						// culture. Non-numeric text throws, and LoadSVGElementFromXMLNode reports
						// that as SVGResult.Exception.
						HashTableAdd(hashTable, tmpCSSPropertyType, Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
					}break;
					case cssPropertyType.CSS_PROPERTY_COLOR:
					{
						// For "inherit" nothing new is stored, so CurrentColor asks the parent
						// unless an earlier entry is still in the table.
						if(attributeValue != "inherit")
						{
							HashTableAdd(hashTable, tmpCSSPropertyType, MiscGraphics.ColorFromString(attributeValue, 1.0f));
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_CURSOR:
					{
						// Stored as raw text, and Cursor returns it unchanged.
						HashTableAdd(hashTable, tmpCSSPropertyType, attributeValue);
					}break;
					case cssPropertyType.CSS_PROPERTY_FONT_FAMILY:
					{
						StringCollection tmpStringList = new StringCollection();
						// A value with no ',' or ';' is a single family name. Otherwise
						// CSVGParse.StringListFromString splits it into candidates, which are
						// tried in order.
						if (attributeValue.IndexOf(',')== -1 && attributeValue.IndexOf(';')== -1)
						{
							tmpStringList.Add(attributeValue);
						}	
						else
						{
							tmpStringList = CSVGParse.StringListFromString(attributeValue);
						}
						try
						{
							foreach (string str in tmpStringList)
							{
								// Quotes and spaces are stripped from the candidate, and spaces
								// from each installed name, before comparing. For example, "'Times
								// New Roman'" becomes "TimesNewRoman" and matches an installed
								// family named "Times New Roman".
								string tmpFontFamilyName= str.Replace("'", "").Replace("\"", "").Replace(" ", "");
								//check through all fonts loaded on system to determine the name is correct
								foreach (FontFamily fam in System.Drawing.FontFamily.Families)
								{
									if (fam.Name.Replace(" ", "") == tmpFontFamilyName)
									{
										// Stores the installed name with its spaces and returns at
										// the first match. If no candidate matches, nothing is
										// stored and FontFamily inherits.
										HashTableAdd(hashTable, tmpCSSPropertyType, fam.Name);
										return true;
									}
								}
							}
						}
						catch
						{
							HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_CURSOR, attributeValue);
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_FONT_SIZE:
					{
						// Stores the CSVGLength object itself rather than a number. This lets
						// FontSize resolve em units against CSVGLength.currentFontSize at the time
						// it is read.
						CSVGLength tmpLength = (CSVGLength)OwnerSVGElement.createSVGLength();
						tmpLength.valueAsString = attributeValue;
						HashTableAdd(hashTable, tmpCSSPropertyType, tmpLength);
					}break;
					case cssPropertyType.CSS_PROPERTY_FONT_STYLE:
					{
						switch(attributeValue)
						{
							case "italic"	: HashTableAdd(hashTable, tmpCSSPropertyType, FontStyle.Italic); break;
							case "normal"	: HashTableAdd(hashTable, tmpCSSPropertyType, FontStyle.Regular); break;
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_FONT_WEIGHT:
					{
						switch(attributeValue)
						{
							case "bold"		: HashTableAdd(hashTable, tmpCSSPropertyType, FontStyle.Bold); break;
							case "normal"	: HashTableAdd(hashTable, tmpCSSPropertyType, FontStyle.Regular); break;
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_OPACITY:
					{
						if (attributeValue != "")
						{
							HashTableAdd(hashTable, tmpCSSPropertyType, Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_STOP_COLOR:
					{
						HashTableAdd(hashTable, tmpCSSPropertyType, this.SetStop(attributeValue));
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE_DASHOFFSET:
					{
						HashTableAdd(hashTable, tmpCSSPropertyType, Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE_LINECAP:
					{
						switch(attributeValue)
						{
							case "butt"	: HashTableAdd(hashTable, tmpCSSPropertyType, strokeLineCapType.STROKE_LINECAP_BUTT); break;
							case "round": HashTableAdd(hashTable, tmpCSSPropertyType, strokeLineCapType.STROKE_LINECAP_ROUND); break;
							case "square": HashTableAdd(hashTable, tmpCSSPropertyType, strokeLineCapType.STROKE_LINECAP_SQUARE); break;
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE_LINEJOIN:
					{
						switch(attributeValue)
						{
							case "round"	: HashTableAdd(hashTable, tmpCSSPropertyType, strokeLineJoinType.STROKE_LINEJOIN_ROUND); break;
							case "bevel": HashTableAdd(hashTable, tmpCSSPropertyType, strokeLineJoinType.STROKE_LINEJOIN_BEVEL); break;
							case "miter": HashTableAdd(hashTable, tmpCSSPropertyType, strokeLineJoinType.STROKE_LINEJOIN_MITER); break;
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_STOP_OPACITY:
					{
						HashTableAdd(hashTable, tmpCSSPropertyType, Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE:
					{
						HashTableAdd(hashTable, tmpCSSPropertyType, this.SetStroke(attributeValue));
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE_DASHARRAY:
					{
						// "none" stores a null entry. StrokeDashArray reads a null entry the same
						// as a missing one and so asks the parent.
						if (attributeValue == "none")
						{
							HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_STROKE_DASHARRAY, null);
						}
						else
						{
							// Each item from MiscStrings.StringListFromString is parsed with the
							// invariant culture; if the items are "5" and "3", the array is {5f,
							// 3f}. A non-numeric item throws.
							StringCollection tmpStrings = MiscStrings.StringListFromString(attributeValue);
							float[] tmpFloatArray = new float[tmpStrings.Count];
							for (int i=0; i< tmpStrings.Count;i++)
								tmpFloatArray[i]=Convert.ToSingle(tmpStrings[i], System.Globalization.CultureInfo.InvariantCulture);
							HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_STROKE_DASHARRAY, tmpFloatArray);
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE_MITERLIMIT:
					{
						HashTableAdd(hashTable, tmpCSSPropertyType, Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE_OPACITY:
					{
						HashTableAdd(hashTable, tmpCSSPropertyType, Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture));
					}break;
					case cssPropertyType.CSS_PROPERTY_STROKE_WIDTH:
					{
						// Unlike font-size, only the resolved float is kept, so StrokeWidth casts
						// the entry directly to float.
						SVGDOM.ISvgLength tmpStrokeWidth = OwnerSVGElement.createSVGLength();
						tmpStrokeWidth.valueAsString = attributeValue;
						HashTableAdd(hashTable, tmpCSSPropertyType, tmpStrokeWidth.value);
					}break;
					
					case cssPropertyType.CSS_PROPERTY_TEXT_ANCHOR:
					{
						switch(attributeValue)
						{
							// text-anchor values start, middle and end map to StringAlignment
							// Near, Center and Far for string layout.
							case "end":		HashTableAdd(hashTable, tmpCSSPropertyType, StringAlignment.Far); break;
							case "middle":	HashTableAdd(hashTable, tmpCSSPropertyType, StringAlignment.Center); break;
							case "start":	HashTableAdd(hashTable, tmpCSSPropertyType, StringAlignment.Near); break;
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_TEXT_DECORATION:
					{
						switch(attributeValue)
						{
							case "underline":		HashTableAdd(hashTable, tmpCSSPropertyType, FontStyle.Underline); break;
							case "line-through":	HashTableAdd(hashTable, tmpCSSPropertyType, FontStyle.Strikeout); break;
							case "none":			HashTableAdd(hashTable, tmpCSSPropertyType, FontStyle.Regular); break;
						}
					}break;
					case cssPropertyType.CSS_PROPERTY_VISIBILITY:
					{
						switch(attributeValue)
						{
							case "visible"	: HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_VISIBILITY, objectVisibilityType.VISIBILITY_VISIBLE); break;
							case "hidden"	:
							// "hidden" and "collapse" both map to VISIBILITY_HIDDEN. "inherit" is
							// stored as is and resolved by the Visibility getter through the
							// parent.
							case "collapse": HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_VISIBILITY, objectVisibilityType.VISIBILITY_HIDDEN); break;
							case "inherit"	: HashTableAdd(hashTable, cssPropertyType.CSS_PROPERTY_VISIBILITY, objectVisibilityType.VISIBILITY_INHERIT); break;
							
						}
					}break;
					// Reached by recognised names with no case above, such as
					// glyph-orientation-vertical. The bit has already been set even though nothing
					// is stored.
					default:
						return false;
					
				}
			}
			return true;
		}

		/// <summary>
		/// Removes the style-attribute entry for a recognised name. Presentation-attribute values
		/// are not touched, and unknown names are ignored.
		/// </summary>
		internal void RemoveCSSProperty(string name)
		{
			cssPropertyType tmpCSSType = CSSProperyTypeFromString(name);
			if (tmpCSSType != cssPropertyType.CSS_PROPERTY_UNSPECIFIED)
			{
				_cssStylePropertyHashTable.Remove(tmpCSSType);
			}
		}

		internal override void Reset()
		{
			base.Reset();

		}

		/// <summary>
		/// Parses a fill value and records how it is painted. "currentColor" sets
		/// _bFillUsesCurrentColor; "url(#id)" saves the id in _sSpecialBrushID and sets
		/// _bUseSpecialBrush; anything else goes to MiscGraphics.ColorFromString at full alpha. The
		/// non-color cases return Color.Empty, which is still a non-null entry, so Fill does not
		/// inherit and callers must check the flags.
		/// </summary>
		private Color SetFill(string fillString)
		{
			if (fillString == "currentColor")
			{
				_bFillUsesCurrentColor = true;
				return Color.Empty;
			}
			_bFillUsesCurrentColor = false;
			if (fillString.Length==0)
			{
				return Color.Empty;
			}

			if (fillString[0]=='u' && fillString[1]=='r' && fillString[2]=='l')
			{
				// The url test looks only at the first three characters. "url(#grad1)" becomes
				// "grad1" after the two replacements.
				fillString = fillString.Replace("url(#","");
				fillString = fillString.Replace(")","");
				_sSpecialBrushID = fillString; 
				_bUseSpecialBrush = true;
				return Color.Empty;
			}
			_bUseSpecialBrush=false;
			return MiscGraphics.ColorFromString(fillString, 1f);
		}
		
		/// <summary>
		/// Returns null on every path and only records the reference id and flag.
		/// </summary>
		private System.Drawing.Drawing2D.GraphicsPath SetClipPath(string clipPathString)
		{
			if (clipPathString.Length==0)
			{
				
				return null;
			}
	

			if (clipPathString[0]=='u' && clipPathString[1]=='r' && clipPathString[2]=='l')
			{
				clipPathString = clipPathString.Replace("url(#","");
				clipPathString = clipPathString.Replace(")","");
				_sSpecialClipPathID = clipPathString;
				_bUseSpecialClipPath = true;
				return null;
			}
			_bUseSpecialClipPath = false;
			return null;
		}

		/// <summary>
		/// "currentColor" sets _bStopUsesCurrentColor. A url(...) value sets the _bUseSpecialBrush
		/// flag shared with fill but keeps no id, and a plain color is parsed at full alpha.
		/// </summary>
		private Color SetStop(string stopString)
		{
			if (stopString == "currentColor")
			{
				_bStopUsesCurrentColor = true;
				return Color.Empty;
			}
			if (stopString.Length==0)
			{
				return Color.Empty;
			}
			

			if (stopString[0]=='u' && stopString[1]=='r' && stopString[2]=='l')
			{
				stopString = stopString.Replace("url(#","");
				stopString = stopString.Replace(")","");
				_bUseSpecialBrush = true;
				return Color.Empty;
			}
			_bUseSpecialBrush=false;
			return MiscGraphics.ColorFromString(stopString, 1f);
		}
		/// <summary>
		/// Follows the same shape as SetFill but for the pen: url ids go to _sSpecialPenID and set
		/// _bUseSpecialPen.
		/// </summary>
		protected Color SetStroke(string strokeString)
		{
			if (strokeString == "currentColor")
			{
                _bStrokeUsesCurrentColor = true;
				return Color.Empty;
			}
			if (strokeString.Length==0)
			{
				return Color.Empty;
			}

			
			if (strokeString[0]=='u' && strokeString[1]=='r' && strokeString[2]=='l')
			{
				strokeString = strokeString.Replace("url(#","");
				strokeString = strokeString.Replace(")","");
				_sSpecialPenID = strokeString;
				_bUseSpecialPen = true;
				return Color.Empty;
			}
			_bUseSpecialPen=false;
			return MiscGraphics.ColorFromString(strokeString, 1f);
		}

		#region ISvgQuickStylable Members

		/// <summary>
		/// Resolves the CSS color property from this element's own value, then the nearest stylable
		/// parent, else Color.Empty. Fill and Stroke do not call this getter; they use
		/// runtimeCurrentColor.
		/// </summary>
		public Color CurrentColor
		{
			get
			{
				object tmpColor= GetProperty(cssPropertyType.CSS_PROPERTY_COLOR);
				if (tmpColor != null)
				{
					return (Color)tmpColor;
				}
				
				// A ParentNode that does not implement ISvgQuickStylable ends the chain, which is
				// why a default follows.
				SVGDOM.Extended.ISvgQuickStylable tmpstyle = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpstyle != null)
				{
					return tmpstyle.CurrentColor; 
				}
				return Color.Empty;
			}
		}

		public string Cursor
		{
			get
			{
				object tmpCursor = this.GetProperty(cssPropertyType.CSS_PROPERTY_CURSOR);
				if (tmpCursor != null)
				{
					return (string)tmpCursor;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpStyleElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpStyleElement != null)
				{
					return tmpStyleElement.Cursor;
				}
				return "";
			
			}
		}

		/// <summary>
		/// An own "none" returns hidden directly. An own VISIBILITY_INHERIT, or no entry at all,
		/// defers to the parent; with no stylable parent the result is VISIBILITY_INHERIT in the
		/// first case and VISIBILITY_VISIBLE in the second.
		/// </summary>
		public objectVisibilityType Display
		{
			get 
			{
				object tmpGeo = GetProperty(cssPropertyType.CSS_PROPERTY_DISPLAY);
				if (tmpGeo!= null)
				{
					if ((objectVisibilityType)tmpGeo == objectVisibilityType.VISIBILITY_INHERIT)
					{
						SVGDOM.Extended.ISvgQuickStylable tmpGele = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
						if (tmpGele!= null)
						{
							return tmpGele.Display;
						}
						return (objectVisibilityType)tmpGeo;

					}
					else
					{
						return (objectVisibilityType)tmpGeo;
					}
				}
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.Display;
				}
				return objectVisibilityType.VISIBILITY_VISIBLE;

			}
		}

		/// <summary>
		/// Checks the currentColor flag first, then the own entry (including the Color.Empty stored
		/// for url fills), then the parent. When inheriting from a parent that uses a special
		/// brush, it turns this element's _bUseSpecialBrush on, so reading Fill can change what
		/// UseSpecialBrush returns afterwards.
		/// </summary>
		public Color Fill
		{
			get 
			{
				if (_bFillUsesCurrentColor)
				{
					return runtimeCurrentColor;
				}
				object tmpFill = GetProperty(cssPropertyType.CSS_PROPERTY_FILL);
				if (tmpFill!= null)
				{
					return (Color)tmpFill;
				}
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					if (tmpGeoElement.UseSpecialBrush)
					{
						_bUseSpecialBrush=true;
					}
					return tmpGeoElement.Fill;

				}
				return Color.Empty;
			}
		}

		public float FillOpacity
		{
			get 
			{
				object tmpGeo = GetProperty(cssPropertyType.CSS_PROPERTY_FILL_OPACITY);
				if (tmpGeo!= null)
				{
					return (float)tmpGeo;
				}
				SVGDOM.Extended.ISvgQuickStylable tmpFillOpacity = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpFillOpacity != null)
				{
					return tmpFillOpacity.FillOpacity;
				}
				// NaN means no fill-opacity is set anywhere up the chain. Callers must test with
				// float.IsNaN, because NaN never equals itself.
				return float.NaN;
			}
		}

		public bool FillUsesCurrentColor
		{
			get
			{
				return _bFillUsesCurrentColor;
			}
		}

		public string FontFamily
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_FONT_FAMILY);
				if (tmpGeo != null)
				{
					return (string)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.FontFamily;
				}
				// Default family when neither this element nor any stylable ancestor names one.
				return "Arial";
			}
		}

		/// <summary>
		/// Reads and writes the static CSVGLength.currentFontSize, so the result depends on the
		/// order of reads. An absolute size such as 20 is written to the static and returned, while
		/// an em size multiplies the current static value.
		/// </summary>
		public float FontSize
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_FONT_SIZE);
				if (tmpGeo != null)
				{
					CSVGLength tmpCSVGLength = tmpGeo as CSVGLength;
					if (tmpCSVGLength.unitType != SVGLengthType.SVG_LENGTHTYPE_EMS)
					{
						CSVGLength.currentFontSize = tmpCSVGLength.value;
						return CSVGLength.currentFontSize;
					}
					else
					{
						// The em result is not written back, so two nested em sizes both multiply
						// the same base. For example, after a parent read sets the static to 20, a
						// child "1.5em" returns 30, and a grandchild "2em" returns 40 rather than
						// 60.
						return CSVGLength.currentFontSize * tmpCSVGLength.value;
					}
				}
				SVGDOM.Extended.ISvgQuickStylable tmpFontSize = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpFontSize != null)
				{
					return tmpFontSize.FontSize;
				}
				// When no size is found anywhere up the chain, the static is reset to 12 and 12 is
				// returned.
				CSVGLength.currentFontSize = 12f;
				return CSVGLength.currentFontSize;
			}
		}

		public FontStyle FontStyle
		{
			get 
			{
				
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_FONT_STYLE);
				if (tmpGeo != null)
				{
					return (FontStyle)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode  as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.FontStyle;
				}
				return FontStyle.Regular;
			}
		}

		public FontStyle FontWeight
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_FONT_WEIGHT);
				if (tmpGeo != null)
				{
					return (FontStyle)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.FontWeight;
				}
				return FontStyle.Regular;
			}
		}

		public string GlyphOrientationVertical
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_GLYPH_ORIENTATION_VERTICAL);
				if (tmpGeo != null)
				{
					return (string)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.GlyphOrientationVertical;
				}
				return null;
			}
		}

		public float Opacity
		{
			get 
			{ 
				object tmpGeo = GetProperty(cssPropertyType.CSS_PROPERTY_OPACITY);
				if (tmpGeo!= null)
				{
					return (float)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.Opacity;
				}
				return 1f;
			}
		}

		/// <summary>
		/// Falls back to the parent's id, so a child inherits a brush reference. SpecialClipPathID
		/// and SpecialPenID below do not inherit.
		/// </summary>
		public string SpecialBrushID
		{
			get
			{
				if (this._sSpecialBrushID != null)
				{
					return this._sSpecialBrushID;
				}
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.SpecialBrushID;
				}
				return null;
			}
		}

		public string SpecialClipPathID
		{
			get
			{
				if (this._sSpecialClipPathID != null)
				{
					return this._sSpecialClipPathID;
				}
				return null;
			}
		}

		public string SpecialPenID
		{
			get
			{
				return this._sSpecialPenID;
			}
		}

		/// <summary>
		/// A stop stored as url or currentColor holds Color.Empty, which is non-null, so it does
		/// not inherit a parent's stop-color.
		/// </summary>
		public Color StopColor
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_STOP_COLOR);
				if (tmpGeo != null)
				{
					return (Color)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StopColor;
				}
				return Color.Empty;
			}
		}

        public float StopOpacity
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_STOP_OPACITY);
				if (tmpGeo != null)
				{
					return (float)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StopOpacity;
				}
				return 1f;
			}
		}
		
		public bool StopUsesCurrentColor
		{
			get
			{
				return _bStopUsesCurrentColor;
			}
		}

		/// <summary>
		/// Uses the same precedence as Fill, but without copying the special-brush flag from the
		/// parent. UseSpecialPen reflects only this element's own stroke value.
		/// </summary>
		public Color Stroke
		{
			get 
			{
				if (_bStrokeUsesCurrentColor)
				{
					return runtimeCurrentColor;
				}
				
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_STROKE);
				if (tmpGeo != null)
				{
					return (Color)tmpGeo ;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.Stroke;
				}
				return Color.Empty;
			}
		}
		public float[] StrokeDashArray
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_STROKE_DASHARRAY);
				if (tmpGeo != null)
				{
					return (float[])tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StrokeDashArray;
				}
				return null;
			}
		}

		public float StrokeDashOffset
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_STROKE_DASHOFFSET);
				if (tmpGeo != null)
				{
					return (float)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StrokeDashOffset;
				}
				return 0f;
			}
		}

		public strokeLineCapType StrokeLineCapType
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_STROKE_LINECAP);
				if (tmpGeo != null)
				{
					return (strokeLineCapType)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StrokeLineCapType;
				}
				// STROKE_LINECAP_NONE is returned when no element up the chain sets a line cap.
				return strokeLineCapType.STROKE_LINECAP_NONE;
			}
		}

		public strokeLineJoinType StrokeLineJoinType
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_STROKE_LINEJOIN);
				if (tmpGeo != null)
				{
					return (strokeLineJoinType)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StrokeLineJoinType;
				}
				return strokeLineJoinType.STROKE_LINEJOIN_NONE;
			}
		}

		public float StrokeMiterLimit
		{
			get 
			{
				object tmpGeo = GetProperty(cssPropertyType.CSS_PROPERTY_STROKE_MITERLIMIT);
				if (tmpGeo != null)
				{
					return (float)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StrokeMiterLimit;
				}
				// When no miterlimit is set anywhere up the chain, 10 is returned.
				return 10f;
			}
		}

		public float StrokeOpacity
		{
			get 
			{
				object tmpGeo = GetProperty(cssPropertyType.CSS_PROPERTY_STROKE_OPACITY);
				if (tmpGeo != null)
				{
					return (float)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StrokeOpacity;
				}
				// Returns NaN like FillOpacity when no element up the chain sets a value.
				return float.NaN;
			}
		}

		public bool StrokeUsesCurrentColor
		{
			get
			{
				return _bStrokeUsesCurrentColor;
			}
		}

		public float StrokeWidth
		{
			get 
			{
				object tmpGeo = GetProperty(cssPropertyType.CSS_PROPERTY_STROKE_WIDTH);
				if (tmpGeo != null)
				{
					return (float)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.StrokeWidth;
				}
				// Returns 1 when no element up the chain sets stroke-width.
				return 1f;
			}
		}

		public StringAlignment TextAnchor
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_TEXT_ANCHOR);
				if (tmpGeo != null)
				{
					return (StringAlignment)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.TextAnchor;
				}
				return StringAlignment.Near;
			}
		}

		public FontStyle TextDecoration
		{
			get 
			{
				object tmpGeo= GetProperty(cssPropertyType.CSS_PROPERTY_TEXT_DECORATION);
				if (tmpGeo != null)
				{
					return (FontStyle)tmpGeo;
				}
				
				SVGDOM.Extended.ISvgQuickStylable tmpGeoElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpGeoElement != null)
				{
					return tmpGeoElement.TextDecoration;
				}
				return FontStyle.Regular;
			}
		}
		public bool UseSpecialBrush
		{
			get
			{
				return _bUseSpecialBrush;
			}
		}

		public bool UseSpecialClipPath
		{
			get
			{
				return _bUseSpecialClipPath;
			}
		}

		public bool UseSpecialPen
		{
			get
			{
				return _bUseSpecialPen;
			}
		}

		/// <summary>
		/// Works like Display but for visibility. An own INHERIT asks the parent and stays INHERIT
		/// only when there is no stylable parent; with no own entry it inherits, and with no
		/// stylable parent it returns VISIBLE.
		/// </summary>
		public objectVisibilityType Visibility
		{
			get 
			{
				
				object tmpVis = GetProperty(cssPropertyType.CSS_PROPERTY_VISIBILITY);
				if (tmpVis!= null)
				{
					if ((objectVisibilityType)tmpVis == objectVisibilityType.VISIBILITY_INHERIT)
					{
						SVGDOM.Extended.ISvgQuickStylable tmpVisElement = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
						if (tmpVisElement != null)
						{
							return tmpVisElement.Visibility;
						}
					}
					return (objectVisibilityType)tmpVis;
					
				}
				SVGDOM.Extended.ISvgQuickStylable tmpVisElement2 = this.ParentNode as SVGDOM.Extended.ISvgQuickStylable;
				if (tmpVisElement2 != null)
				{
					return tmpVisElement2.Visibility;
				}
				return objectVisibilityType.VISIBILITY_VISIBLE;
			}
		}

		#endregion
	}
}
