/*
 * Supports SVG animation through value holders that pair a base value, loaded from markup, with an
 * animated value that animation overwrites and ResetAnimatedValue restores from the base.
 * CSVGAnimatedAttibuteContainer maps attribute names to holders and passes load and change strings
 * to the matching one. CSVGAnimateMotionElement builds its motion data (a resampled path, from/to
 * points or a values list) during Reset. On each UpdateTarget it turns elapsed time into a
 * progress fraction and writes the resulting point as a translate, with optional rotation, into
 * the target's animated transform list. CSVGAnimateTransformElement finds or appends one transform
 * of the requested kind on its first update and rewrites it from the computed value. Both elements
 * add the target to the document's dirty list whenever they change it.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;


using System.Collections.Specialized;
using System.ComponentModel.Design;

using System.Xml;
using DOM;


using System.Windows.Forms;

namespace SVGDOM
{
	/// <summary>
	/// Animates a colour attribute: the from and to colours are stored as separate red, green and
	/// blue byte fields, and every other attribute is handled by the base element.
	/// </summary>
	internal class CSVGAnimateColor : CSVGAnimateElement, ISvgAnimateColorElement
	{
		internal CSVGAnimateColor(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{
		}
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			// The target type is set on every call, before the switch, so attributes passed on to
			// the base class also see Color as the target type.
			this._targetAttributeType = typeof(Color);
			switch (attributeName)
			{
				case "from":
				{
					// The colour is parsed with alpha 1, and only its R, G and B channels are
					// kept; any alpha in the string is dropped.
					Color color = MiscGraphics.ColorFromString(attributeValue, 1f);
					this._fromValueR = color.R;
					this._fromValueG = color.G;
					this._fromValueB = color.B;
					break;
				}
				case "to":
				{
					Color color = MiscGraphics.ColorFromString(attributeValue, 1f);
					this._toValueR = color.R;
					this._toValueG = color.G;
					this._toValueB = color.B;
					break;
				}
				default:
					return base.LoadValueOnNodeChange(attributeName, attributeValue);
			}
			// Only from and to reach this line; all other names return whatever the base class
			// returns.
			return true;
		}
		internal override void Reset()
		{
			// Set before base.Reset() so the base reset runs with the colour type in place.
			this._targetAttributeType = typeof(Color);
			base.Reset();
		}
	}
	/// <summary>
	/// Holds an ordered list of name/holder entries instead of a dictionary, so lookups are linear
	/// scans and the same name can be inserted more than once.
	/// </summary>
	public class CSVGAnimatedAttibuteContainer
	{
		private ArrayList AnimatedAttributeList = new ArrayList();
		public void Clear()
		{
			this.AnimatedAttributeList.Clear();
		}
		public int FindIndex(string attributeName)
		{
			// The loop does not stop at the first match, so the last matching entry wins: with "x"
			// at positions 0 and 3, the result is 3. Returns -1 when nothing matches.
			int result = -1;
			for (int i = 0; i < this.AnimatedAttributeList.Count; i++)
			{
				AnimatedAttributeEntry animatedAttributeEntry = this.AnimatedAttributeList[i] as AnimatedAttributeEntry;
				if (animatedAttributeEntry != null && animatedAttributeEntry.m_AttributeName == attributeName)
				{
					result = i;
				}
			}
			return result;
		}
		/// <summary>
		/// Passes a load string to the holder's base value. Returns false when no holder is
		/// registered under that name, so the caller can fall back to other handling; the holder's
		/// own return value is ignored.
		/// </summary>
		public bool HandleLoadNode(string attributeName, string attributeValue)
		{
			bool result = false;
			int index = this.FindIndex(attributeName);
			if (index > -1)
			{
				AnimatedAttributeEntry animatedAttributeEntry = this.AnimatedAttributeList[index] as AnimatedAttributeEntry;
				(animatedAttributeEntry.m_AnimatedAttibute as ISvgAnimatedAttribute).HandleLoadNode(attributeValue);
				result = true;
			}
			return result;
		}
		/// <summary>
		/// Same lookup as HandleLoadNode, but the string goes to the holder's animated value
		/// instead.
		/// </summary>
		public bool HandleNodeChange(string attributeName, string attributeValue)
		{
			bool result = false;
			int index = this.FindIndex(attributeName);
			if (index > -1)
			{
				AnimatedAttributeEntry animatedAttributeEntry = this.AnimatedAttributeList[index] as AnimatedAttributeEntry;
				(animatedAttributeEntry.m_AnimatedAttibute as ISvgAnimatedAttribute).HandleNodeChange(attributeValue);
				result = true;
			}
			return result;
		}
		/// <summary>
		/// Only objects that implement ISvgAnimatedAttribute are stored; anything else is rejected
		/// with -1. Otherwise the result is the new entry's index. Names are not checked for
		/// duplicates.
		/// </summary>
		public int Insert(string attributeName, object animatedAttibute)
		{
			int result;
			if (animatedAttibute is ISvgAnimatedAttribute)
			{
				AnimatedAttributeEntry value = new AnimatedAttributeEntry
				{
					m_AttributeName = attributeName,
					m_AnimatedAttibute = animatedAttibute
				};
				result = this.AnimatedAttributeList.Add(value);
			}
			else
			{
				result = -1;
			}
			return result;
		}
		/// <summary>
		/// Restores every holder's animated value from its base value. Returns true when at least
		/// one entry exists and false for an empty list. Every entry comes from Insert, so each
		/// cast here finds an entry holding an ISvgAnimatedAttribute.
		/// </summary>
		public bool ResetAnimatedValues()
		{
			bool result = false;
			for (int i = 0; i < this.AnimatedAttributeList.Count; i++)
			{
				AnimatedAttributeEntry animatedAttributeEntry = this.AnimatedAttributeList[i] as AnimatedAttributeEntry;
				(animatedAttributeEntry.m_AnimatedAttibute as ISvgAnimatedAttribute).ResetAnimatedValue();
				result = true;
			}
			return result;
		}
	}
	/// <summary>
	/// Only the exact lowercase string "true" gives true; "TRUE", "1", an empty string and every
	/// other value give false.
	/// </summary>
	internal class CSVGAnimatedBoolean : ISvgAnimatedBoolean, ISvgAnimatedAttribute
	{
		private bool m_animVal;
		private bool m_baseVal;
		public bool HandleLoadNode(string attributeValue)
		{
			if (attributeValue == "true")
			{
				this.m_baseVal = true;
			}
			else
			{
				this.m_baseVal = false;
			}
			return true;
		}
		public bool HandleNodeChange(string attributeValue)
		{
			if (attributeValue == "true")
			{
				this.m_animVal = true;
			}
			else
			{
				this.m_animVal = false;
			}
			return true;
		}
		public void ResetAnimatedValue()
		{
			// Discards whatever animation wrote and returns the animated value to the loaded base.
			this.m_animVal = this.m_baseVal;
		}
		public bool animVal
		{
			get
			{
				return this.m_animVal;
			}
			set
			{
				this.m_animVal = value;
			}
		}
		public bool baseVal
		{
			get
			{
				return this.m_baseVal;
			}
			set
			{
				this.m_baseVal = value;
			}
		}
	}
	/// <summary>
	/// Strings are converted with Convert.ToUInt16 under the current culture, so the stored value
	/// is a whole number from 0 to 65535, and a null string gives 0.
	/// </summary>
	internal class CSVGAnimatedEnumeration : ISvgAnimatedEnumeration, ISvgAnimatedAttribute
	{
		public ushort m_animVal;
		public ushort m_baseVal;
		public bool HandleLoadNode(string attributeValue)
		{
			this.m_baseVal = System.Convert.ToUInt16(attributeValue);
			return true;
		}
		public bool HandleNodeChange(string attributeValue)
		{
			this.m_animVal = System.Convert.ToUInt16(attributeValue);
			return true;
		}
		public void ResetAnimatedValue()
		{
			this.m_animVal = this.m_baseVal;
		}
		/// <summary>
		/// There is no setter. The animated value changes only through HandleNodeChange,
		/// ResetAnimatedValue or the public field.
		/// </summary>
		public ushort animVal
		{
			get
			{
				return this.m_animVal;
			}
		}
		public ushort baseVal
		{
			get
			{
				return this.m_baseVal;
			}
			set
			{
				this.m_baseVal = value;
			}
		}
	}
	/// <summary>
	/// Both lengths come from the root element's factory and share the orientation given to the
	/// constructor. Load and change strings are converted as unsigned 16-bit integers, so the
	/// stored value is always a whole number from 0 to 65535.
	/// </summary>
	internal class CSVGAnimatedLength : ISvgAnimatedLength, ISvgAnimatedAttribute
	{
		private ISvgLength m_animVal;
		private ISvgLength m_baseVal;
		public ISvgLength animVal
		{
			get
			{
				return this.m_animVal;
			}
		}
		public ISvgLength baseVal
		{
			get
			{
				return this.m_baseVal;
			}
		}
		public CSVGAnimatedLength(ISvgSvgElement rootElement, SVGOrientation orientation)
		{
			this.m_animVal = rootElement.createSVGLength();
			((CSVGLength)this.m_animVal).orientation = orientation;
			this.m_baseVal = rootElement.createSVGLength();
			((CSVGLength)this.m_baseVal).orientation = orientation;
		}
		public bool HandleLoadNode(string attributeValue)
		{
			this.m_baseVal.value = System.Convert.ToUInt16(attributeValue);
			return true;
		}
		public bool HandleNodeChange(string attributeValue)
		{
			this.m_animVal.value = System.Convert.ToUInt16(attributeValue);
			return true;
		}
		public void ResetAnimatedValue()
		{
			// Copies only the numeric value into the existing animated length object, so code that
			// already holds animVal sees the reset without taking a new reference.
			this.m_animVal.value = this.m_baseVal.value;
		}
	}
	/// <summary>
	/// Keeps two separate lists. This class does not implement ISvgAnimatedAttribute, so the
	/// container's Insert rejects it.
	/// </summary>
	internal class CSVGAnimatedLengthList : ISvgAnimatedLengthList
	{
		private CSVGLengthList _animVal = new CSVGLengthList();
		private CSVGLengthList _baseVal = new CSVGLengthList();
		public ISvgLengthList animVal
		{
			get
			{
				return this._animVal;
			}
		}
		public ISvgLengthList baseVal
		{
			get
			{
				return this._baseVal;
			}
		}
	}
	/// <summary>
	/// Both values start at -1 until loaded. The property setters raise ValueChangedEvent before
	/// they store the new value, so a handler that reads the property sees the old value.
	/// HandleLoadNode and HandleNodeChange write the fields directly and raise no event.
	/// </summary>
	internal class CSVGAnimatedNumber : ISvgAnimatedNumber, ISvgAnimatedAttribute
	{
		public event EventHandler ValueChangedEvent;
		protected float m_animVal = -1f;
		protected float m_baseVal = -1f;
		public bool HandleLoadNode(string attributeValue)
		{
			// The invariant culture makes "1.5" parse the same way whatever the machine's locale.
			this.m_baseVal = System.Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture);
			return true;
		}
		public bool HandleNodeChange(string attributeValue)
		{
			this.m_animVal = System.Convert.ToSingle(attributeValue, System.Globalization.CultureInfo.InvariantCulture);
			return true;
		}
		public void ResetAnimatedValue()
		{
			this.m_animVal = this.m_baseVal;
		}
		public float animVal
		{
			get
			{
				return this.m_animVal;
			}
			set
			{
				if (this.ValueChangedEvent != null)
				{
					this.ValueChangedEvent(this, new EventArgs());
				}
				this.m_animVal = value;
			}
		}
		public float baseVal
		{
			get
			{
				return this.m_baseVal;
			}
			set
			{
				if (this.ValueChangedEvent != null)
				{
					this.ValueChangedEvent(this, new EventArgs());
				}
				this.m_baseVal = value;
			}
		}
	}
	/// <summary>
	/// Both the animated and base values start with align and meetOrSlice set to UNKNOWN until
	/// something assigns them.
	/// </summary>
	internal class CSVGAnimatedPreserveAspectRatio : ISvgAnimatedPreserveAspectRatio
	{
		private ISvgPreserveAspectRatio _baseVal;
		private ISvgPreserveAspectRatio _animVal = new CSVGPreserveAspectRatio();
		public CSVGAnimatedPreserveAspectRatio()
		{
			this._animVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_UNKNOWN;
			this._animVal.meetOrSlice = SVGMeetOrSliceType.SVG_MEETORSLICE_UNKNOWN;
			this._baseVal = new CSVGPreserveAspectRatio();
			this._baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_UNKNOWN;
			this._baseVal.meetOrSlice = SVGMeetOrSliceType.SVG_MEETORSLICE_UNKNOWN;
		}
		public ISvgPreserveAspectRatio animVal
		{
			get
			{
				return this._animVal;
			}
		}
		public ISvgPreserveAspectRatio baseVal
		{
			get
			{
				return this._baseVal;
			}
		}
	}
	/// <summary>
	/// Holds a rectangle given as four numbers: x, y, width and height.
	/// </summary>
	internal class CSVGAnimatedRect : ISvgAnimatedRect, ISvgAnimatedAttribute
	{
		private ISvgRect m_animVal = new CSVGRect();
		private ISvgRect m_baseVal = new CSVGRect();
		public bool HandleLoadNode(string attributeValue)
		{
			// Exactly four items are required. Any other count, including an empty string, gives
			// the default 0 0 10 10. A part that parses to NaN becomes 0, so "NaN 5 20 20" gives 0
			// 5 20 20.
			StringCollection stringCollection = CSVGParse.StringListFromString(attributeValue);
			if (stringCollection.Count == 4)
			{
				this.m_baseVal.x = System.Convert.ToSingle(stringCollection[0], System.Globalization.CultureInfo.InvariantCulture);
				this.m_baseVal.y = System.Convert.ToSingle(stringCollection[1], System.Globalization.CultureInfo.InvariantCulture);
				this.m_baseVal.width = System.Convert.ToSingle(stringCollection[2], System.Globalization.CultureInfo.InvariantCulture);
				this.m_baseVal.height = System.Convert.ToSingle(stringCollection[3], System.Globalization.CultureInfo.InvariantCulture);
				if (float.IsNaN(this.m_baseVal.x))
				{
					this.m_baseVal.x = 0f;
				}
				if (float.IsNaN(this.m_baseVal.y))
				{
					this.m_baseVal.y = 0f;
				}
				if (float.IsNaN(this.m_baseVal.width))
				{
					this.m_baseVal.width = 0f;
				}
				if (float.IsNaN(this.m_baseVal.height))
				{
					this.m_baseVal.height = 0f;
				}
			}
			else
			{
				this.m_baseVal.x = 0f;
				this.m_baseVal.y = 0f;
				this.m_baseVal.width = 10f;
				this.m_baseVal.height = 10f;
			}
			return true;
		}
		/// <summary>
		/// Same parsing and defaults as HandleLoadNode, applied to the animated rectangle.
		/// </summary>
		public bool HandleNodeChange(string attributeValue)
		{
			StringCollection stringCollection = CSVGParse.StringListFromString(attributeValue);
			if (stringCollection.Count == 4)
			{
				this.m_animVal.x = System.Convert.ToSingle(stringCollection[0], System.Globalization.CultureInfo.InvariantCulture);
				this.m_animVal.y = System.Convert.ToSingle(stringCollection[1], System.Globalization.CultureInfo.InvariantCulture);
				this.m_animVal.width = System.Convert.ToSingle(stringCollection[2], System.Globalization.CultureInfo.InvariantCulture);
				this.m_animVal.height = System.Convert.ToSingle(stringCollection[3], System.Globalization.CultureInfo.InvariantCulture);
				if (float.IsNaN(this.m_animVal.x))
				{
					this.m_animVal.x = 0f;
				}
				if (float.IsNaN(this.m_animVal.y))
				{
					this.m_animVal.y = 0f;
				}
				if (float.IsNaN(this.m_animVal.width))
				{
					this.m_animVal.width = 0f;
				}
				if (float.IsNaN(this.m_animVal.height))
				{
					this.m_animVal.height = 0f;
				}
			}
			else
			{
				this.m_animVal.x = 0f;
				this.m_animVal.y = 0f;
				this.m_animVal.width = 10f;
				this.m_animVal.height = 10f;
			}
			return true;
		}
		/// <summary>
		/// Copies field by field, so the animated rectangle object keeps its identity.
		/// </summary>
		public void ResetAnimatedValue()
		{
			this.m_animVal.x = this.m_baseVal.x;
			this.m_animVal.y = this.m_baseVal.y;
			this.m_animVal.width = this.m_baseVal.width;
			this.m_animVal.height = this.m_baseVal.height;
		}
		public ISvgRect animVal
		{
			get
			{
				return this.m_animVal;
			}
		}
		public ISvgRect baseVal
		{
			get
			{
				return this.m_baseVal;
			}
		}
	}
	/// <summary>
	/// Both strings start empty, not null, so callers can read Length before anything is loaded.
	/// </summary>
	internal class CSVGAnimatedString : ISvgAnimatedString, ISvgAnimatedAttribute
	{
		public string m_animVal = "";
		private string m_baseVal = "";
		public bool HandleLoadNode(string attributeValue)
		{
			this.m_baseVal = attributeValue;
			return true;
		}
		public bool HandleNodeChange(string attributeValue)
		{
			this.m_animVal = attributeValue;
			return true;
		}
		public void ResetAnimatedValue()
		{
			this.m_animVal = this.m_baseVal;
		}
		public string animVal
		{
			get
			{
				return this.m_animVal;
			}
			set
			{
				this.m_animVal = value;
			}
		}
		public string baseVal
		{
			get
			{
				return this.m_baseVal;
			}
			set
			{
				this.m_baseVal = value;
			}
		}
	}
	/// <summary>
	/// The animation elements below insert into the animated list only and leave the base list
	/// unchanged.
	/// </summary>
	internal class CSVGAnimatedTransformList : ISvgAnimatedTransformList
	{
		private ISvgTransformList _animVal = new CSVGTransformList();
		private ISvgTransformList _baseVal = new CSVGTransformList();
		public ISvgTransformList animVal
		{
			get
			{
				return this._animVal;
			}
		}
		public ISvgTransformList baseVal
		{
			get
			{
				return this._baseVal;
			}
		}
	}
	internal class CSVGAnimateMotionElement : CSVGAnimationElement, ISvgAnimateMotionElement, ISvgAnimationElement, ISvgElement, IElement, INode, IXmlElement, IXmlNode, ISvgTests, ISvgExternalResourcesRequired, IElementTimeControl
	{
		/// <summary>
		/// _floatValues holds sampled motion points. _transform caches the translate transform that
		/// this element writes into the target's animated transform list.
		/// </summary>
		private bool _bTransformAddedToTarget;
		protected PointF[] _floatValues;
		protected PointF _fromValue;
		private GraphicsPath _graphicspath;
		protected int _iterationCount;
		protected int _lastIterationCount;
		protected PointF _newValueAccumulator;
		private CSVGPathSegList _pathSegList;
		private CSVGAnimatedString _rotate;
		protected PointF _toValue;
		private CSVGTransform _transform;
		bool IXmlElement.IsEmpty
		{
			get
			{
				return this.IsEmpty;
			}
			set
			{
				this.IsEmpty = value;
			}
		}
		/// <summary>
		/// Stays null until a path attribute has been loaded.
		/// </summary>
		public ISvgPathSegList pathSegList
		{
			get
			{
				return this._pathSegList;
			}
		}
		/// <summary>
		/// Stays null until a rotate attribute has been loaded.
		/// </summary>
		public ISvgAnimatedString rotate
		{
			get
			{
				return this._rotate;
			}
		}
		internal CSVGAnimateMotionElement(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{
			// Motion starts with no rotation until a rotate attribute selects a mode.
			this._iterationCount = 0;
			this._motionRotationType = animateMotionRotationType.ANIMATE_MOTION_ROTATION_NONE;
		}
		/// <summary>
		/// Writes the current point into the target as a translate. It reuses the first translate
		/// already in the target's animated list; if none exists, it creates one and inserts it at
		/// index 0. The same transform object then receives any rotation.
		/// </summary>
		protected void ApplyNewValuesToTarget()
		{
			ISvgTransformable svgTransformable = this.targetElement as ISvgTransformable;
			((CSVGDocument)base.OwnerDocument).dirtyElementList.Add(this.targetElement);
			ulong index = 0;
			while (index < svgTransformable.transform.animVal.numberOfItems)
			{
				ISvgTransform item = svgTransformable.transform.animVal.getItem(index);
				if (item.type == SVGTransformType.SVG_TRANSFORM_TRANSLATE)
				{
					this._transform = (CSVGTransform)item;
					break;
				}
				index++;
			}
			if (this._transform == null)
			{
				this._transform = new CSVGTransform();
				this._transform.setTranslate(this._newPointFValue.X, this._newPointFValue.Y);
				svgTransformable.transform.animVal.insertItemBefore(this._transform, 0ul);
			}
			else
			{
				this._transform.Reset();
				this._transform.setTranslate(this._newPointFValue.X, this._newPointFValue.Y);
			}
			switch (this._motionRotationType)
			{
				case animateMotionRotationType.ANIMATE_MOTION_ROTATION_AUTO:
				case animateMotionRotationType.ANIMATE_MOTION_ROTATION_AUTOREVERSE:
				{
					// The arctangent of the slope ratio only covers -90 to 90 degrees, so 180 is
					// added whenever _slopeX is negative to reach the other half of the circle.
					// For example, slope (-1, 0) gives 0 + 180 = 180. Auto-reverse adds a further
					// 180.
					float angle = (float)MiscMath.AtanInDegrees(this._slopeY / this._slopeX);
					if ((this._slopeY > 0f && this._slopeX < 0f) || (this._slopeY <= 0f && this._slopeX < 0f))
					{
						angle += 180f;
					}
					if (this._motionRotationType == animateMotionRotationType.ANIMATE_MOTION_ROTATION_AUTOREVERSE)
					{
						angle += 180f;
					}
					this._transform.setRotate(angle, 0f, 0f);
					break;
				}
				case animateMotionRotationType.ANIMATE_MOTION_ROTATION_ANGLE:
				{
					// A fixed angle is read by parsing the rotate string as an SVG length, so "45"
					// gives 45. Every rotation here is about the origin (0, 0).
					CSVGLength cSVGLength = this.OwnerSVGElement.createSVGLength() as CSVGLength;
					cSVGLength.valueAsString = this._rotate.animVal;
					this._transform.setRotate(cSVGLength.value, 0f, 0f);
					break;
				}
			}
		}
		/// <summary>
		/// Reads the first two items as X and Y and ignores the rest; a missing item stays 0. For
		/// example, "10 20" gives (10, 20) and "5" gives (5, 0).
		/// </summary>
		private PointF CreatePointFromString(string xyString)
		{
			PointF result = default(PointF);
			StringCollection stringCollection = CSVGParse.StringListFromString(xyString);
			if (stringCollection.Count > 0)
			{
				result.X = System.Convert.ToSingle(stringCollection[0], System.Globalization.CultureInfo.InvariantCulture);
			}
			if (stringCollection.Count > 1)
			{
				result.Y = System.Convert.ToSingle(stringCollection[1], System.Globalization.CultureInfo.InvariantCulture);
			}
			return result;
		}
		/// <summary>
		/// Resamples the flattened path into evenly spaced points. It sums the length of the
		/// polyline, then makes 100 samples, or point count + 10 when the path has more than 100
		/// points. Each sample advances stepLength along the current segment; once the walked
		/// distance passes that segment's length, it emits the segment's end point and moves to the
		/// next segment. For a single segment from (0,0) to (100,0), the step is 1, sample i lies
		/// at x = i, and the last sample is forced to 100.
		/// </summary>
		private void InterpolatePoints()
		{
			int pointCount = this._graphicspath.PathPoints.Length;
			float length = 0f;
			float dx = 0f;
			float dy = 0f;
			for (int i = 0; i < this._graphicspath.PathPoints.Length - 1; i++)
			{
				dx = Math.Abs(this._graphicspath.PathPoints[i + 1].X - this._graphicspath.PathPoints[i].X);
				dy = Math.Abs(this._graphicspath.PathPoints[i + 1].Y - this._graphicspath.PathPoints[i].Y);
				length += (float)Math.Sqrt(dx * dx + dy * dy);
			}
			float stepLength = 0f;

			int sampleCount = 100;
			if (pointCount > sampleCount)
			{
				sampleCount = pointCount + 10;
			}
			// length still holds the total path length here; from this point on it is reused for
			// the current segment's length.
			stepLength = length / sampleCount;
			this._floatValues = new PointF[sampleCount];
			this._floatValues[0].X = this._graphicspath.PathPoints[0].X;
			this._floatValues[0].Y = this._graphicspath.PathPoints[0].Y;
			int pointIndex = 1;
			float segmentDx = 0f;
			float segmentDy = 0f;
			bool newSegment = true;
			float walked = 0f;
			float stepFraction = 0f;
			for (int i = 1; i < sampleCount; i++)
			{
				if (newSegment)
				{
					segmentDx = this._graphicspath.PathPoints[pointIndex].X - this._graphicspath.PathPoints[pointIndex - 1].X;
					segmentDy = this._graphicspath.PathPoints[pointIndex].Y - this._graphicspath.PathPoints[pointIndex - 1].Y;
					length = (float)Math.Sqrt(segmentDx * segmentDx + segmentDy * segmentDy);
					stepFraction = stepLength / length;
				}
				walked += stepLength;
				if (walked > length)
				{
					this._floatValues[i].X = this._graphicspath.PathPoints[pointIndex].X;
					this._floatValues[i].Y = this._graphicspath.PathPoints[pointIndex].Y;
					// Any leftover distance is dropped when moving on, so the next segment starts
					// counting from its first point.
					walked = 0f;
					pointIndex++;
					newSegment = true;
				}
				else
				{
					this._floatValues[i].X = this._floatValues[i - 1].X + segmentDx * stepFraction;
					this._floatValues[i].Y = this._floatValues[i - 1].Y + segmentDy * stepFraction;
				}
			}
			// The last sample is pinned to the path's end point, so motion at progress 1 finishes
			// exactly on the path end.
			this._floatValues[this._floatValues.Length - 1].X = this._graphicspath.PathPoints[this._graphicspath.PathPoints.Length - 1].X;
			this._floatValues[this._floatValues.Length - 1].Y = this._graphicspath.PathPoints[this._graphicspath.PathPoints.Length - 1].Y;
		}
		/// <summary>
		/// path builds a new segment list (empty for an empty string). rotate stores its string and
		/// picks a mode: auto, auto-reverse, or a fixed angle for any other value. Exceptions are
		/// recorded in LastException and reported as SVGResult.Exception instead of propagating.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			SVGResult result;
			try
			{
				if (attrName == "path")
				{
					this._pathSegList = new CSVGPathSegList();
					if (attrValue != "")
					{
						CSVGPathElement.ParseCommands(attrValue, this._pathSegList);
					}
					result = SVGResult.OK;
				}
				else if (attrName == "rotate")
				{
					this._rotate = new CSVGAnimatedString();
					this._rotate.baseVal = attrValue;
					if (attrValue == "auto")
					{
						this._motionRotationType = animateMotionRotationType.ANIMATE_MOTION_ROTATION_AUTO;
					}
					else if (attrValue == "auto-reverse")
					{
						this._motionRotationType = animateMotionRotationType.ANIMATE_MOTION_ROTATION_AUTOREVERSE;
					}
					else
					{
						this._motionRotationType = animateMotionRotationType.ANIMATE_MOTION_ROTATION_ANGLE;
					}
					result = SVGResult.OK;
				}
				else
				{
					result = base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (Exception lastException)
			{
				this.LastException = lastException;
				result = SVGResult.Exception;
			}
			return result;
		}
		/// <summary>
		/// After the base handling, begin and dur are scaled by 1000, which puts them in the same
		/// unit UpdateTarget uses when it multiplies the current time by 1000.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);
			switch (attributeName)
			{
				case "begin":
					this._beginValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000f;
					break;
				case "dur":
					this._durationValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000f;
					break;
			}
			return true;
		}
		/// <summary>
		/// Rebuilds the motion data. Later blocks override earlier ones, so a values list takes
		/// precedence over from/to, which takes precedence over a path or mpath. The path's sampled
		/// points stay in _floatValues until a values list replaces them.
		/// </summary>
		internal override void Reset()
		{
			base.Reset();
			// Children are reset first, so an mpath child's href is current before it is read
			// below.
			foreach (XmlNode xmlNode in this.ChildNodes)
			{
				CSVGElement cSVGElement = xmlNode as CSVGElement;
				if (cSVGElement != null)
				{
					cSVGElement.Reset();
				}
			}
			if (this._rotate != null)
			{
				this._rotate.animVal = this._rotate.baseVal;
			}
			// A path attribute takes precedence over mpath children. Flatten turns curves into
			// straight segments, which InterpolatePoints needs. The mpath loop stops at the first
			// href that does not resolve to a path element, and each one that does resolve
			// rebuilds the points, so the last resolved mpath wins.
			if (base.HasAttribute("path"))
			{
				this._motionType = animateMotionType.ANIMATE_MOTION_PATH;
				this._graphicspath = new GraphicsPath();
				CSVGPathElement.SetSVGPath(this._pathSegList, this._graphicspath);
				this._graphicspath.Flatten();
				this.InterpolatePoints();
			}
			else
			{
				foreach (XmlNode xmlNode2 in this.ChildNodes)
				{
					ISvgMPathElement svgMPathElement = xmlNode2 as ISvgMPathElement;
					if (svgMPathElement != null)
					{
						CSVGPathElement cSVGPathElement = base.OwnerDocument.GetElementById(svgMPathElement.href.animVal) as CSVGPathElement;
						if (cSVGPathElement == null)
						{
							break;
						}
						this._motionType = animateMotionType.ANIMATE_MOTION_PATH;
						this._graphicspath = new GraphicsPath();
						CSVGPathElement.SetSVGPath(cSVGPathElement.animatedPathSegList, this._graphicspath);
						this._graphicspath.Flatten();
						this.InterpolatePoints();
					}
				}
			}
			// The duration is derived again from the dur string on every reset.
			this._durationValue = CSVGParse.ExtractTimeValues(this.dur.animVal) * 1000f;
			if (this.from.animVal.Length > 0)
			{
				this._motionType = animateMotionType.ANIMATE_MOTION_FROM_TO;
				this._fromValue = this.CreatePointFromString(this.from.animVal);
			}
			if (this.to.animVal.Length > 0)
			{
				this._motionType = animateMotionType.ANIMATE_MOTION_FROM_TO;
				this._toValue = this.CreatePointFromString(this.to.animVal);
			}
			// Values are read as flat X Y pairs, and a trailing odd number is dropped: "0 0 10 20
			// 5" gives two points, (0,0) and (10,20).
			if (this._values != null && this._values.baseVal.Length > 0)
			{
				this._motionType = animateMotionType.ANIMATE_MOTION_VALUES;
				StringCollection stringCollection = CSVGParse.StringListFromString(this._values.baseVal);
				this._floatValues = new PointF[stringCollection.Count / 2];
				int pointIndex = 0;
				for (int i = 0; i + 1 < stringCollection.Count; i++, i++)
				{
					this._floatValues[pointIndex].X = System.Convert.ToSingle(stringCollection[i], System.Globalization.CultureInfo.InvariantCulture);
					this._floatValues[pointIndex].Y = System.Convert.ToSingle(stringCollection[i + 1], System.Globalization.CultureInfo.InvariantCulture);
					pointIndex++;
				}
			}
			if (base.HasAttribute("keyTimes") && this._floatValues != null)
			{
				// Key times are spread evenly at j/n, so four points give 0, 0.25, 0.5 and 0.75;
				// the attribute's own contents are not read. They are only set when a path or
				// values list has set _floatValues.
				for (int j = 0; j < this._floatValues.Length; j++)
				{
					this._keyTimeList.Add((float)j / this._floatValues.Length);
				}
			}
		}
		/// <summary>
		/// Returns false when the animation has not started. Before the begin time it returns true
		/// without changing anything. After begin, elapsed milliseconds are split into a whole
		/// iteration count and a fractional progress. For example, with begin 1000, dur 2000 and a
		/// current time of 4.5 seconds, 3500 ms have elapsed, giving iteration 1 and progress 0.75.
		/// </summary>
		public override bool UpdateTarget()
		{
			if (!this._animationStarted)
			{
				return false;
			}
			float timeElapsed = this.getCurrentTime() * 1000f;
			if (!(timeElapsed >= this._beginValue))
			{
				return true;
			}
			if (!float.IsNaN(this._beginValue))
			{
				timeElapsed -= this._beginValue;
			}
			this._iterationCount = System.Convert.ToInt32(Math.Floor(timeElapsed / this._durationValue));
			timeElapsed /= this._durationValue;
			timeElapsed -= (float)Math.Floor(timeElapsed);
			float progress = timeElapsed;
			if (this.repeatCount.animVal != "indefinite" && this.repeatCount.animVal.Length != 0)
			{
				// A numeric repeat count is floored, so "2.5" allows two iterations.
				int repeats = (int)Math.Floor(System.Convert.ToDouble(this.repeatCount.animVal, System.Globalization.CultureInfo.InvariantCulture));
				if (repeats == this._iterationCount || repeats < this._iterationCount)
				{
					// An animation started by an event stops and clears its counters once the
					// count is reached, so a later event can start it again.
					if (this._startsOnEvent)
					{
						this._animationStarted = false;
						this._iterationCount = 0;
						this._lastIterationCount = 0;
						return false;
					}
				}
				if (repeats < this._iterationCount)
				{
					return false;
				}
				// On exactly the final iteration, progress is held at 1, so the target stays at
				// the end value.
				if (repeats == this._iterationCount)
				{
					progress = 1f;
				}
			}
			switch (this._motionType)
			{
				case animateMotionType.ANIMATE_MOTION_FROM_TO:
					// Linear interpolation plus the accumulator offset: from (0,0) to (100,50) at
					// progress 0.75 gives (75, 37.5).
					this._newPointFValue.X = this._newValueAccumulator.X + this._fromValue.X + (this._toValue.X - this._fromValue.X) * progress;
					this._newPointFValue.Y = this._newValueAccumulator.Y + this._fromValue.Y + (this._toValue.Y - this._fromValue.Y) * progress;
					break;
				case animateMotionType.ANIMATE_MOTION_VALUES:
					this.SetNewValueFromValueList(progress, this._floatValues);
					break;
				case animateMotionType.ANIMATE_MOTION_PATH:
					this.SetNewValueFromValueList(progress, this._floatValues);
					break;
			}
			// Applied on every update that gets this far, whichever motion type is set.
			this.ApplyNewValuesToTarget();
			return true;
		}
	}
	/// <summary>
	/// Animates one transform kind (scale, translate, rotate, skewX or skewY) on the target by
	/// rewriting a single transform in the target's animated transform list.
	/// </summary>
	internal class CSVGAnimateTransformElement : CSVGAnimateElement, ISvgAnimateTransformElement, ISvgAnimationElement, ISvgElement, IElement, INode, IXmlElement, IXmlNode, ISvgTests, ISvgExternalResourcesRequired, IElementTimeControl
	{
		private CSVGTransform _transform;
		private ISvgAnimatedString _transformType;
		/// <summary>
		/// Nothing here clears this flag, so Initialize runs only on the first UpdateTarget of the
		/// element's lifetime.
		/// </summary>
		private bool bInitialized;
		bool IXmlElement.IsEmpty
		{
			get
			{
				return this.IsEmpty;
			}
			set
			{
				this.IsEmpty = value;
			}
		}
		public ISvgAnimatedString type
		{
			get
			{
				return this._transformType;
			}
		}
		internal CSVGAnimateTransformElement(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{
			this._transformType = new CSVGAnimatedString();
		}
		/// <summary>
		/// Scans the target's whole animated transform list and keeps the last item whose kind
		/// matches the type string. If none matches, it appends a new transform. If the target
		/// cannot be transformed, _transform stays null. The flag is set first, so a failed lookup
		/// is not retried.
		/// </summary>
		private void Initialize()
		{
			this.bInitialized = true;
			ISvgTransformable svgTransformable = this.targetElement as ISvgTransformable;
			if (svgTransformable != null)
			{
				ulong index = 0;
				while (index < svgTransformable.transform.animVal.numberOfItems)
				{
					ISvgTransform item = svgTransformable.transform.animVal.getItem(index);
					if (this._transformType.animVal == "scale" && item.type == SVGTransformType.SVG_TRANSFORM_SCALE)
					{
						this._transform = (CSVGTransform)item;
					}
					else if (this._transformType.animVal == "translate" && item.type == SVGTransformType.SVG_TRANSFORM_TRANSLATE)
					{
						this._transform = (CSVGTransform)item;
					}
					else if (this._transformType.animVal == "rotate" && item.type == SVGTransformType.SVG_TRANSFORM_ROTATE)
					{
						this._transform = (CSVGTransform)item;
					}
					else if (this._transformType.animVal == "skewX" && item.type == SVGTransformType.SVG_TRANSFORM_SKEWX)
					{
						this._transform = (CSVGTransform)item;
					}
					else if (this._transformType.animVal == "skewY" && item.type == SVGTransformType.SVG_TRANSFORM_SKEWY)
					{
						this._transform = (CSVGTransform)item;
					}
					index++;
				}
				if (this._transform == null)
				{
					this._transform = new CSVGTransform();
					this._transform = (CSVGTransform)svgTransformable.transform.animVal.appendItem(this._transform);
				}
			}
		}
		/// <summary>
		/// type goes to the base value of _transformType; every other attribute is passed to the
		/// base class. Exceptions are recorded in LastException and reported as
		/// SVGResult.Exception.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				if (attrName != null && attrName == "type")
				{
					this._transformType.baseVal = attrValue;
				}
				else
				{
					return base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (Exception lastException)
			{
				this.LastException = lastException;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}
		/// <summary>
		/// from and to are read from the element's own from/to animated strings, not from
		/// attributeValue, and each must be a single number; an empty value keeps the previous
		/// number.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);
			switch (attributeName)
			{
				case "type":
					this._transformType.animVal = attributeValue;
					break;
				case "begin":
					this._beginValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000f;
					break;
				case "dur":
					this._durationValue = CSVGParse.ExtractTimeValues(attributeValue) * 1000f;
					break;
				case "from":
					if (attributeValue.Length > 0)
					{
						this._fromValue = System.Convert.ToSingle(this.from.animVal, System.Globalization.CultureInfo.InvariantCulture);
					}
					break;
				case "to":
					if (attributeValue.Length > 0)
					{
						this._toValue = System.Convert.ToSingle(this.to.animVal, System.Globalization.CultureInfo.InvariantCulture);
					}
					break;
			}
			return true;
		}
		/// <summary>
		/// Copies the type string to its animated value before base.Reset(). Translate works on
		/// points; for any other kind, the target type is left to the base reset.
		/// </summary>
		internal override void Reset()
		{
			this._transformType.animVal = this._transformType.baseVal;
			if (this._transformType.animVal == "translate")
			{
				this._targetAttributeType = typeof(PointF);
			}
			base.Reset();
		}
		/// <summary>
		/// Does nothing while no new value exists. Otherwise it resets the cached transform and
		/// applies exactly one setter chosen by the type string. Scale is uniform, so 2 gives
		/// scale(2, 2); rotation is about the origin; translate expects a boxed PointF. An
		/// unrecognised type leaves the transform in its reset state.
		/// </summary>
		protected override void SetNewValueOnTarget()
		{
			if (this._newValue != null)
			{
				((CSVGDocument)base.OwnerDocument).dirtyElementList.Add(this.targetElement);
				this._transform.Reset();
				if (this._transformType.animVal != null)
				{
					if (!this._transformType.animVal.Equals("rotate"))
					{
						if (this._transformType.animVal.Equals("scale"))
						{
							this._transform.setScale((float)this._newValue, (float)this._newValue);
						}
						else if (this._transformType.animVal.Equals("skewX"))
						{
							this._transform.setSkewX((float)this._newValue);
						}
						else if (this._transformType.animVal.Equals("skewY"))
						{
							this._transform.setSkewY((float)this._newValue);
						}
						else if (this._transformType.animVal.Equals("translate"))
						{
							PointF pointF = (PointF)this._newValue;
							this._transform.setTranslate(pointF.X, pointF.Y);
						}
					}
					else
					{
						this._transform.setRotate((float)this._newValue, 0f, 0f);
					}
				}
			}
		}
		/// <summary>
		/// Finds or creates the transform on the first update, so the target's transform list is
		/// inspected at that point rather than at load time. Returns true whatever the base update
		/// reports.
		/// </summary>
		public override bool UpdateTarget()
		{
			if (!this.bInitialized)
			{
				this.Initialize();
			}
			base.UpdateTarget();
			return true;
		}
	}
}
