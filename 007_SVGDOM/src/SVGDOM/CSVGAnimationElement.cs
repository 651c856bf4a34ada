/*
 * Base class for SVG animation elements: it parses animation attributes, starts and stops
 * animations from timers or events, and interpolates points along a value list for subclasses.
 * Attributes arrive through LoadSVGElementFromXMLNode, which writes base values, or
 * LoadValueOnNodeChange, which writes animated values. Reset then copies base values into animated
 * values, resolves the target, parses the begin list, wires event triggers through ConnectEvent
 * and works out from/to for "by" animations. beginElement and endElement switch _animationStarted
 * and raise OnBegin/OnEnd, and those events can start or stop other animations that subscribed
 * through ConnectEvent. OnDraw calls the virtual UpdateTarget, which subclasses override, often
 * using _newPointFValue from SetNewValueFromValueList.
 */
namespace SVGDOM{
	using System;
	using System.Collections;
	using System.Collections.Specialized;
	using System.Xml;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using SVGDOM.Extended;

	/// <summary>
	/// Summary description for CSVGAnimationElement.
	/// 
	/// Implements interfaces:  
	/// ISVGAnimationElement, ISVGTests, ISVGExternalResourcesRequired
	/// 
	/// Implements: SVGAnimationElement, SVGTests, SVGExternalResourcesRequired. 
	/// </summary>
	internal class CSVGAnimationElement : CSVGElement, ISvgAnimationElement, DOM.IXmlElement, ISvgTests, ISvgExternalResourcesRequired, IElementTimeControl{
        //Event handler
        public event SVGDOM.Extended.BeginEventHandler OnBegin;
        public event SVGDOM.Extended.EndEventHandler OnEnd;

		/// <summary>
		/// Every animated string is created here except _values and _begin, which stay null until
		/// their attributes are loaded; Reset and LoadValueOnNodeChange check _begin for null for
		/// that reason. _beginValue stays NaN until beginElement or Reset computes a time.
		/// </summary>
		public CSVGAnimationElement(string prefix, string localName,
            string namespaceURI, XmlDocument doc)
			:base(prefix, localName, namespaceURI, doc){
			_beginValue = float.NaN;

			_href = new CSVGAnimatedString();
			_attributeName = new CSVGAnimatedString();
			_attributeType = new CSVGAnimatedString();
			_end = new CSVGAnimatedString();
			_dur = new CSVGAnimatedString();
			_min = new CSVGAnimatedString();
			_max = new CSVGAnimatedString();
			_restart = new CSVGAnimatedString();
			_repeatCount = new CSVGAnimatedString();
			_repeatDur = new CSVGAnimatedString();
			_fill = new CSVGAnimatedString();
			_from = new CSVGAnimatedString();
			_to = new CSVGAnimatedString();
			_additive = new CSVGAnimatedString();
			_accumulate = new CSVGAnimatedString();

			_isAdditive = false;
			_isAccumulate = false;
			
			_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_LINEAR;

			_animationStarted = false;
            _by = new CSVGAnimatedString();
		}
		/// <summary>
		/// Saves the target attribute's current value in _initialTargetAttributeValue, marks the
		/// animation started and stamps _beginValue. It then raises OnBegin, so animations chained
		/// to this one through ConnectEvent react in the same call.
		/// </summary>
		public bool beginElement(){
			if(targetElement != null){
				_initialTargetAttributeValue = _targetElement.GetAttribute(attributeName.animVal);
			}
			_animationStarted = true;
			// getCurrentTime returns seconds, so this stores milliseconds: 2.5 s since the SVG
			// start gives 2500.
			_beginValue = getCurrentTime() * 1000;
			//fire this event so subscribers can take action
			if (OnBegin != null)
			{
				OnBegin();
			}

			return true;
		}

		/// <summary>
		/// This overload has the signature of the mouse event delegates, so ConnectEvent can
		/// subscribe it directly to a control's mouse events; sender and arguments are ignored.
		/// </summary>
		public void beginElement(System.Xml.XmlElement sender, MouseEventArgsF evtArg){
			beginElement();
		}
		/// <summary>
		/// Marks the animation started and raises OnBegin, but neither records the initial
		/// attribute value nor updates _beginValue; the offset argument is not read.
		/// </summary>
		public bool beginElementAt(  float offset  ){
			_animationStarted = true;
			//fire event handler
			if (OnBegin != null)
			{
				OnBegin();
			}	
			return true;
		}
		/// <summary>
		/// Takes an event reference of the form "id.event" or "event" and subscribes this element's
		/// beginElement or endElement to that source, as eventString selects. For
		/// "PauseButton.click", the id is looked up in the document; with no id the target element
		/// is the source. The source can be another animation element, whose OnBegin/OnEnd fire for
		/// the suffixes "begin" and "end", or a MouseEvents control. Only the "end" case returns
		/// false, setting ObjectInError, when no source is found; "begin" with no source returns
		/// true without subscribing.
		/// </summary>
		private bool ConnectEvent(string eventString, string objectEvent) 
		{
			//.componentID.mouseover
			//1. More than 1 event
			if (objectEvent.IndexOf('.') == -1) 
				objectEvent = "." + objectEvent;

			// A reference with more than one dot splits into three or more parts, so no source is
			// resolved below.
			string[] strArray = objectEvent.Split(new char[]{'.'});
			
			CSVGAnimationElement animationElement = null;
			MouseEvents vgControl = null;
			//
			if (strArray.Length == 2) 
			{
				if (strArray[0].Length>0)
				{
					// The "as" cast yields null for elements that are not animations, so the same
					// id is looked up again as a MouseEvents control.
					animationElement = OwnerDocument.GetElementById(strArray[0].Trim()) as CSVGAnimationElement;
					if (null == animationElement)
					{
						vgControl = OwnerDocument.GetElementById(strArray[0].Trim()) as MouseEvents;
						if (null == vgControl)
						{
							//this svg trigger event not exist.
						}
					}
				}
				else
				{
					// With no id, the source is this animation's own target: the parent element by
					// default, or the element named by href.
					animationElement = targetElement as CSVGAnimationElement;
					if (null == animationElement)
						vgControl = targetElement as MouseEvents;
				}
			}
				switch (eventString) 
				{
					case "begin":
						if (null != animationElement)
						{
							// Suffixes other than "begin" and "end" subscribe nothing for
							// animation sources.
							switch (strArray[1]) 
							{
								case "begin":
								{
									animationElement.OnBegin += new SVGDOM.Extended.BeginEventHandler(beginElement);
									break;
								}
								case "end":
								{
									animationElement.OnEnd += new SVGDOM.Extended.EndEventHandler(beginElement);
									break;
								}
							}
						}
						else if (null != vgControl)
						{
							switch (strArray[1])
							{
								case "mouseover":
									vgControl.MouseOver += new SVGDOM.Extended.MouseOverEventHandler(beginElement);
									break;
								case "mouseclick":
								case "click":
									// "mouseclick" and "click" both map to the MouseClick event.
									vgControl.MouseClick += new SVGDOM.Extended.MouseClickEventHandler(beginElement);
									break;
								case "mousedown":
									vgControl.MouseDown += new SVGDOM.Extended.MouseDownEventHandler(beginElement);
									break;
								case "mouseup":
									vgControl.MouseUp += new SVGDOM.Extended.MouseUpEventHandler(beginElement);
									break;
								case "mousemove":
									vgControl.MouseMove += new SVGDOM.Extended.MouseMoveEventHandler(beginElement);
									break;
								case "mouseout":
									vgControl.MouseOut += new SVGDOM.Extended.MouseOutEventHandler(beginElement);
									break;
							}
						}
						break;
					case "end":
						if (null != animationElement)
						{
							switch (strArray[1]) 
							{
								case "begin":
								{
									animationElement.OnBegin += new SVGDOM.Extended.BeginEventHandler(endElement);
									break;
								}
								case "end":
								{
									animationElement.OnEnd += new SVGDOM.Extended.EndEventHandler(endElement);
									break;
								}
							}
						}
						else
						{
							// Unlike the begin branch, a missing end source is reported through
							// ObjectInError and a false return.
							if (null == vgControl)
							{
								CSVGElement.ObjectInError = this;
								return false;
							}
							switch (strArray[1])
							{
								case "mouseover":
									vgControl.MouseOver += new SVGDOM.Extended.MouseOverEventHandler(endElement);
									break;
								case "mouseclick":
								case "click":
									vgControl.MouseClick += new SVGDOM.Extended.MouseClickEventHandler(endElement);
									break;
								case "mousedown":
									vgControl.MouseDown += new SVGDOM.Extended.MouseDownEventHandler(endElement);
									break;
								case "mouseup":
									vgControl.MouseUp += new SVGDOM.Extended.MouseUpEventHandler(endElement);
									break;
								case "mousemove":
									vgControl.MouseMove += new SVGDOM.Extended.MouseMoveEventHandler(endElement);
									break;
								case "mouseout":
									vgControl.MouseOut += new SVGDOM.Extended.MouseOutEventHandler(endElement);
									break;
							}
						}
						break;
				}
			return true;
		}

		//--------------------------------------------------------------------------
		#region IXmlElement Members

		bool DOM.IXmlElement.IsEmpty
		{
			get
			{
				return IsEmpty;
			}
			set
			{
				IsEmpty = value;
			}
		}

		#endregion
		
		/// <summary>
		/// Clears the started flag and raises OnEnd, which starts or stops any animation that
		/// subscribed with an "end" suffix. Subclasses can override it to add their own stop
		/// handling.
		/// </summary>
		public virtual bool endElement(){
			_animationStarted = false;
			//fire event handler
			if (OnEnd != null)
			{
				OnEnd();
			}
			return true;
		}

		/// <summary>
		/// Mouse-delegate-shaped overload for ConnectEvent, as for beginElement.
		/// </summary>
		public void endElement(System.Xml.XmlElement sender, MouseEventArgsF evtArg){
			endElement();
		}
		public bool endElementAt(  float offset  ){
			return true;
		}
		/// <summary>
		/// Elapsed seconds since the owner SVG element's start time: with TickCount at 15000 and a
		/// start time of 12500, the result is 2.5. OwnerSVGElement must be a CSVGSVGElement, or the
		/// cast throws.
		/// </summary>
		public float getCurrentTime(){
			return (System.Environment.TickCount-((CSVGSVGElement)OwnerSVGElement).getStartTime())/1000f;
		}
		/// <summary>
		/// These timing queries return fixed values and compute nothing.
		/// </summary>
		public float getSimpleDuration(){
			return 0f;
		}
		public float getStartTime(){
			return 0;
		}
		public bool hasExtension(  string extension  ){
			return true;
		}

		/// <summary>
		/// Stores each recognised attribute in the base value of its animated string; unknown names
		/// go to the base class.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue){
			SVGResult res;
			try{
				// Each call resets the target to the parent element; Reset later re-resolves it
				// from href, so the final target does not depend on the order in which attributes
				// are read.
				_targetElement = ParentNode as CSVGElement;
				switch(attrName){
					case "values":
						// _values is created only when the attribute appears, so null means "no
						// values list"; Reset depends on this for "to"-only animations.
						_values = new CSVGAnimatedString();
						_values.baseVal = attrValue;
						break;
					case "href":
					case "xlink:href":
						_href.baseVal = attrValue;
						// The direct cast throws if the id names a node that is not a CSVGElement;
						// the catch below records the exception.
						_targetElement = (CSVGElement)OwnerDocument.GetElementById(attrValue);
						break;
					case "attributeName":
						_attributeName.baseVal = attrValue;
						//Get Style Type
						_targetAttributeType = CSVGStylableObject.GetStyleType(attributeName.baseVal);
						if(_attributeName.baseVal == "d"){
							_targetAttributeType = typeof(CSVGPathSeg);
						}
						break;
					case "attributeType":
						_attributeType.baseVal = attrValue;
						break;
					case "by":
						_by.baseVal = attrValue;
						break;
					case "begin":
						// _begin exists only when a begin attribute is present; otherwise Reset
						// skips begin parsing entirely.
						_begin = new CSVGAnimatedString();
						_begin.baseVal = attrValue;
						break;
					case "end":
						_end.baseVal = attrValue;
						break;
					case "dur":
						_dur.baseVal = attrValue;
						break;
					case "min":
						_min.baseVal = attrValue;
						break;
					case "max":
						_max.baseVal = attrValue;
						break;
					case "restart":
						_restart.baseVal = attrValue;
						break;
					case "repeatCount":
						_repeatCount.baseVal = attrValue;
						break;
					case "repeatDur":
						_repeatDur.baseVal = attrValue;
						break;
					case "fill":
						_fill.baseVal = attrValue;
						break;
					case "from":
						_from.baseVal = attrValue;
						break;
					case "to":
						_to.baseVal = attrValue;
						break;
					case "additive":
						_additive.baseVal = attrValue;
						break;
					case "accumulate":
						_accumulate.baseVal = attrValue;
						break;
					case "calcMode":
						// Any value other than the three listed, "paced" included, selects paced
						// mode.
						switch(attrValue){
							case "linear":
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_LINEAR;
								break;
							case "discrete":
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_DISCRETE;
								break;
							case "spline":
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_SPLINE;
								break;
							default:
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_PACED;
								break;
						}
						break;
					case "keySplines":
						// Each group of four numbers (x1 y1 x2 y2) forms the control points of a
						// cubic curve from (0,0) to (100,100), scaled by 100 from the unit square.
						// Flattening turns it into a polyline, stored as one PointF array per
						// interval. For example, "0 0 1 1" gives a straight diagonal. A count that
						// is not a multiple of four indexes past the list and throws into the
						// catch. InvariantCulture makes "0.5" parse the same under any locale.
						_splineList = new ArrayList();
						StringCollection keyStrings = CSVGParse.StringListFromString(attrValue);
						for(int j=0; j < keyStrings.Count; j+= 4){
							GraphicsPath gp = new GraphicsPath();
                            gp.AddBezier(
                                0, 0,
                                Convert.ToSingle(keyStrings[j], System.Globalization.CultureInfo.InvariantCulture) * 100,
                                Convert.ToSingle(keyStrings[j + 1], System.Globalization.CultureInfo.InvariantCulture) * 100,
                                Convert.ToSingle(keyStrings[j + 2], System.Globalization.CultureInfo.InvariantCulture) * 100,
                                Convert.ToSingle(keyStrings[j + 3], System.Globalization.CultureInfo.InvariantCulture) * 100,
                                100, 100
                            );
							gp.Flatten();

							_splineList.Add(gp.PathPoints);
						}
						break;
					default: res = base.LoadSVGElementFromXMLNode(attrName, attrValue);
						return res;
				}
			}catch(Exception ex){
				LastException = ex;
				res = SVGResult.Exception;
			}
			return SVGResult.OK;
		}

		/// <summary>
		/// Mirrors LoadSVGElementFromXMLNode but writes animated values, for attribute changes
		/// after loading. The target is defaulted to the parent only when none is set yet. Unknown
		/// names return the base class's result; recognised names return false.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attrName, string attrValue){
			if(_targetElement == null){
				_targetElement = ParentNode as CSVGElement;
			}

			try{
				bool res;
				switch(attrName){
					case "values":
						_values = new CSVGAnimatedString();
						_values.animVal = attrValue;
						break;
					case "href":
					case "xlink:href":
						_href.animVal = attrValue;
						_targetElement = (CSVGElement)OwnerDocument.GetElementById(attrValue);
						break;
					case "attributeName":
						_attributeName.animVal = attrValue;
						//Get Style Type
						_targetAttributeType = CSVGStylableObject.GetStyleType(attributeName.animVal);
						if(_attributeName.animVal == "d"){
							_targetAttributeType = typeof(CSVGPathSeg);
						}
						break;
					case "attributeType":
						_attributeType.animVal = attrValue;
						break;
					case "by":
						_by.animVal = attrValue;
						break;
					case "begin":
						// An existing _begin is kept so that its base value from loading survives.
						if(_begin == null){
							_begin = new CSVGAnimatedString();
						}
						_begin.animVal = attrValue;
						break;
					case "end":
						_end.animVal = attrValue;
						break;
					case "dur":
						_dur.animVal = attrValue;
						break;
					case "min":
						_min.animVal = attrValue;
						break;
					case "max":
						_max.animVal = attrValue;
						break;
					case "restart":
						_restart.animVal = attrValue;
						break;
					case "repeatCount":
						_repeatCount.animVal = attrValue;
						break;
					case "repeatDur":
						_repeatDur.animVal = attrValue;
						break;
					case "fill":
						_fill.animVal = attrValue;
						break;
					case "from":
						_from.animVal = attrValue;
						break;
					case "to":
						_to.animVal = attrValue;
						break;
					case "additive":
						_additive.animVal = attrValue;
						break;
					case "accumulate":
						_accumulate.animVal = attrValue;
						break;
					case "calcMode":
						switch(attrValue){
							case "linear":
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_LINEAR;
								break;
							case "discrete":
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_DISCRETE;
								break;
							case "spline":
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_SPLINE;
								break;
							default:
								_calcMode = animateCalcMode.ANIMATE_MOTION_CALCMODE_PACED;
								break;
						}
						break;
					case "keySplines":
						_splineList = new ArrayList();
						StringCollection keyStrings = CSVGParse.StringListFromString(attrValue);
						for(int j=0; j < keyStrings.Count; j+= 4){
							GraphicsPath gp = new GraphicsPath();
							gp.AddBezier(
								0,0,
								Convert.ToSingle(keyStrings[j], System.Globalization.CultureInfo.InvariantCulture) * 100,
								Convert.ToSingle(keyStrings[j + 1], System.Globalization.CultureInfo.InvariantCulture) * 100,
								Convert.ToSingle(keyStrings[j + 2], System.Globalization.CultureInfo.InvariantCulture) * 100,
								Convert.ToSingle(keyStrings[j + 3], System.Globalization.CultureInfo.InvariantCulture) * 100,
								100,100
								);
							gp.Flatten();
							_splineList.Add(gp.PathPoints);
						}
						break;
					default: res = base.LoadValueOnNodeChange(attrName, attrValue);
						return res;
				}
			}catch(Exception ex){
				LastException = ex;
				return false;
			}
			return false;
		}
		
		/// <summary>
		/// Drawing an animation element paints nothing; it only calls UpdateTarget so subclasses
		/// can push the current animated value to their target on each draw.
		/// </summary>
		internal override void OnDraw (  System.Drawing.Graphics g  ){
			UpdateTarget();
		}

		//When something in the targetElement has changed
		//Reset all the animation parameters
		internal override void Reset (){
			// Restores every animated value from its base value and re-derives timing, target and
			// from/to; base.Reset runs first.
			base.Reset();
			_href.animVal = _href.baseVal;
			_attributeName.animVal = _attributeName.baseVal;
			_attributeType.animVal = _attributeType.baseVal;
			_end.animVal = _end.baseVal;
			_dur.animVal = _dur.baseVal;
			_min.animVal = _min.baseVal;
			_max.animVal = _max.baseVal;
			_restart.animVal = _restart.baseVal;
			_repeatCount.animVal = _repeatCount.baseVal;
			StringCollection _beginList = null;
			if(_begin != null){
				//This can have multiple begin values, separated by comma
				//Find the first begin value, and set that timeout
				_beginList = MiscStrings.StringListFromString(_begin.baseVal);
				for(int j=0; j<_beginList.Count; j++){
					string _beginString = _beginList[j];
					if(_beginString.Length > 0){
						if(_beginString == "indefinite"){
							_startsOnEvent = true;
						}else{
							if(!Char.IsNumber(_beginString[0])){
								if (_beginString.IndexOf('.') != -1 || Char.IsLetter(_beginString[0])) 
								{
									//.PauseButton.click
									if (ConnectEvent("begin", _beginString))
									{
										_startsOnEvent = true;
									}
								}
							}
							if(Char.IsDigit(_beginString[0])){
								_beginValue = CSVGParse.ExtractTimeValues(_beginString)*1000;
								_beginValue += getCurrentTime()*1000;
							}
						}
					};
					// The end attribute is wired as an event only while the begin entry being
					// examined is not numeric, and only if end itself starts with a non-digit and
					// has a dot or a leading letter.
					if(_beginList[j].Length > 0 && _end.baseVal.Length>0 && !Char.IsNumber(_beginList[j][0])) {
						if (!Char.IsDigit(_end.baseVal[0]) && (_end.baseVal.IndexOf('.') != -1 || Char.IsLetter(_end.baseVal[0]))) 
						{
							ConnectEvent("end",_end.baseVal);
							_endsOnEvent = true;
						}
					}
				}
			}
			
			if(_repeatCount.animVal == ""){
				// default is "1"
				_repeatCount.animVal = "1";
			}
			_repeatDur.animVal = _repeatDur.baseVal;
			_fill.animVal = _fill.baseVal;
			_from.animVal = _from.baseVal;
			_to.animVal = _to.baseVal;
			_by.animVal = _by.baseVal;

			// When href is set, the target comes from it; the "as" cast gives null for an id that
			// names no CSVGElement.
			if (_href.animVal.Length != 0){
				_targetElement = OwnerDocument.GetElementById(_href.animVal) as CSVGElement;
			}
			_additive.animVal = _additive.baseVal;
			// Only the exact string "sum" turns on additive or accumulate behaviour; any other
			// value, including an empty one, turns it off.
			if (_additive.animVal == "sum"){
				_isAdditive = true;
			}else{
				_isAdditive = false;
			}
			
			_accumulate.animVal = _accumulate.baseVal;
			if (_accumulate.animVal == "sum"){
				_isAccumulate = true;
			}else{
				_isAccumulate = false;
			}

			// The animation waits only when there is exactly one begin entry and it is
			// event-driven. No begin attribute, a numeric begin or several entries start it at
			// once. _startsOnEvent is not cleared here, so once set it stays set.
			if(_startsOnEvent == true && _beginList != null && _beginList.Count == 1 ){
				_animationStarted = false;
			}else{
				_animationStarted = true;
			}
			// "from" with "by": "to" becomes their sum, so from "10" and by "5" give "15". Both
			// must be single numbers, or Convert.ToSingle throws out of Reset.
			if(_by.animVal.Length > 0 && _to.animVal.Length == 0 && _from.animVal.Length != 0){
				_to.animVal =
					Convert.ToString(Convert.ToSingle(_from.animVal, System.Globalization.CultureInfo.InvariantCulture) +
						Convert.ToSingle(_by.animVal, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture);
			}else if(_by.animVal.Length > 0 && _to.animVal.Length == 0 && _from.animVal.Length == 0){
				// "by" alone: "from" is the target attribute's current value and "to" is that plus
				// "by". A missing target flags ObjectInError and stops Reset; a target without the
				// attribute leaves from and to empty.
				if (_targetElement == null)
				{
					CSVGElement.ObjectInError = this;
					return;
				}
				if(_targetElement.GetAttributeNode(attributeName.animVal,Prefix) != null){
					_from.animVal = _targetElement.GetAttribute(attributeName.animVal);
					_to.animVal = 
						Convert.ToString(Convert.ToSingle(_from.animVal, System.Globalization.CultureInfo.InvariantCulture) +
							Convert.ToSingle(_by.animVal, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.CultureInfo.InvariantCulture);
				}
			}else if(_by.animVal.Length == 0 && _to.animVal.Length != 0 && _from.animVal.Length == 0 && _values == null){
				// "to" alone without a values list starts from the target's current attribute
				// value when it has one; a missing target is flagged in ObjectInError.
				if (_targetElement != null)
				{
					if(_targetElement.GetAttributeNode(attributeName.animVal, Prefix) != null){
						_from.animVal = _targetElement.GetAttribute(attributeName.animVal);
					}				
				}
				else
				{
					CSVGElement.ObjectInError = this;
				}
			}
		}
		
		/// <summary>
		/// Maps progress from 0 to 1 onto the polyline in points and stores the result in
		/// _newPointFValue. The segment index is floor((n-1)·p): with 5 points and p = 0.6, value
		/// is 2.4, so the segment runs from points[2] to points[3] with fraction 0.4. Linear and
		/// paced modes add 0.4 of that segment's delta. Discrete mode stays on points[2]. Progress
		/// above 0.99 snaps to the last point, which also keeps floor+1 inside the array. points
		/// needs at least two entries.
		/// </summary>
		protected void SetNewValueFromValueList(float percentDone, PointF[] points){
			//to avoid a floating point error
			if(percentDone > .99){
				_newPointFValue.X = points[points.Length-1].X;
				_newPointFValue.Y = points[points.Length-1].Y;
			}else{
				float value = (points.Length-1) * percentDone;
				float mod = value % 1;
				int floor = Convert.ToInt32(Math.Floor(value));
				_slopeX = points[floor+1].X - points[floor].X;
				_slopeY = points[floor+1].Y - points[floor].Y;

				_newPointFValue.X = points[floor].X;
				_newPointFValue.Y = points[floor].Y;
				if(_calcMode == animateCalcMode.ANIMATE_MOTION_CALCMODE_LINEAR || _calcMode == animateCalcMode.ANIMATE_MOTION_CALCMODE_PACED){
					_newPointFValue.X += _slopeX * mod;
					_newPointFValue.Y += _slopeY * mod;
				}else if(_calcMode == animateCalcMode.ANIMATE_MOTION_CALCMODE_SPLINE){
					//Re map to 0 - 100
					float value2 = _splineList.Count * percentDone;
					float mod2 = value2 % 1;
					int floor2 = Convert.ToInt32(Math.Floor(value2));
					PointF[] pfa = (System.Drawing.PointF[])_splineList[floor2];
					int splineIndex = 0;
					// Finds the first flattened point beyond the local X; the segment ending there
					// brackets the wanted position.
					for( splineIndex = 0; splineIndex < pfa.Length; splineIndex++){
						if(pfa[splineIndex].X > mod2 * 100){
							break;
						}
					}
					//slope between current and last point
					float deltax1 = pfa[splineIndex].X - mod2 * 100;
					// mod3 is the share of that segment lying to the right of the local X.
					// Subtracting that share of the Y delta gives the curve's Y at the local X,
					// and dividing by 100 returns it to the 0–1 range.
					float mod3 = deltax1/(pfa[splineIndex].X - pfa[splineIndex -1].X);
					float slope2 = (pfa[splineIndex].Y - pfa[splineIndex -1].Y) * mod3;
					float newy = (pfa[splineIndex].Y - slope2)/100f;
					_newPointFValue.Y += _slopeY * newy;

					//do the x;
					float deltax = (pfa[splineIndex].X - pfa[splineIndex -1].X) * mod3;
					float newx = (pfa[splineIndex].X - deltax)/100f;
					_newPointFValue.X += _slopeX * newx;
				}
			}
		}

		/// <summary>
		/// Does nothing in this class; OnDraw calls it, and subclasses override it to apply the
		/// animated value to the target.
		/// </summary>
		public virtual bool UpdateTarget() {
			return true;
		}
		

		#region ISVGAnimationElement_Members
		public ISvgAnimatedString  accumulate{
			get{
				return _accumulate;
			}
		}

		public ISvgAnimatedString  additive{
			get{
				return _additive;
			}
		}

		/// <summary>
		/// Can be set from outside to start or pause the animation without raising OnBegin or
		/// OnEnd.
		/// </summary>
		public bool AnimationStarted{
			get{return _animationStarted;}
			set{_animationStarted = value;}
		}

		public ISvgAnimatedString  attributeName{
			get{
				return _attributeName;
			}
		}

		public ISvgAnimatedString  attributeType{
			get{
				return _attributeType;
			}
		}

		public ISvgAnimatedString  begin{
			get{
				return _begin;
			}
		}

		public ISvgAnimatedString  by{
			get{
				return _by;
			}
		}

		public ISvgAnimatedString  dur{
			get{
				return _dur;
			}
		}

		public ISvgAnimatedString  end{
			get{
				return _end;
			}
		}

		/// <summary>
		/// Set by Reset when the end attribute names an event trigger.
		/// </summary>
		internal bool EndsOnEvent{
			get{return _endsOnEvent;}
		}

		#endregion

		#region ISVGExternalResourcesRequired_Members
		//ReadOnly
		public ISvgAnimatedBoolean  externalResourcesRequired{ 
			// No external-resources flag is kept, so this returns null.
			get{
				return null;
			}
		}
		#endregion

		public ISvgAnimatedString  fill{
			get{
				return _fill;
			}
		}

		public ISvgAnimatedString  from{
			get{
				return _from;
			}
		}

		#region ISVGURIReference Members
		public ISvgAnimatedString  href{
			get{
				return _href;
			}
		}
		#endregion

		public ISvgAnimatedString  max{
			get{
				return _max;
			}
		}

		public ISvgAnimatedString  min{
			get{
				return _min;
			}
		}

		public ISvgAnimatedString  repeatCount{
			get{
				return _repeatCount;
			}
		}

		public ISvgAnimatedString  repeatDur{
			get{
				return _repeatDur;
			}
		}
		private ISvgAnimatedString _accumulate;
		private ISvgAnimatedString _additive;
		protected bool _animationStarted;
		private ISvgAnimatedString _attributeName;
		private ISvgAnimatedString _attributeType;
		private ISvgAnimatedString _begin;
		/// <summary>
		/// Begin time in milliseconds on the same clock as getCurrentTime multiplied by 1000.
		/// </summary>
		protected float _beginValue;
		private ISvgAnimatedString _by;
		protected animateCalcMode _calcMode;
		private ISvgAnimatedString _dur;
		protected float _durationValue;
		private ISvgAnimatedString _end;
		protected bool _endsOnEvent;
		private ISvgAnimatedString _fill;
		private ISvgAnimatedString _from;
		private ISvgAnimatedString _href;
		protected string _initialTargetAttributeValue;
		protected bool _isAccumulate;
		protected bool _isAdditive;
		protected ArrayList _keyTimeList;
		private ISvgAnimatedString _max;
		private ISvgAnimatedString _min;
		protected animateMotionRotationType _motionRotationType;
		protected animateMotionType _motionType;
		/// <summary>
		/// Output of SetNewValueFromValueList, read by subclasses when they update the target.
		/// </summary>
		protected PointF _newPointFValue;
		protected object _newValue;
		private ISvgAnimatedString _repeatCount;
		private ISvgAnimatedString _repeatDur;
		private ISvgAnimatedString _restart;
		/// <summary>
		/// X and Y deltas of the value-list segment currently being interpolated.
		/// </summary>
		protected float _slopeX;
		protected float _slopeY;
		/// <summary>
		/// One flattened key-spline curve per interval, each a PointF array in the 0–100 square.
		/// </summary>
		protected ArrayList _splineList;
		protected bool _startingEventFired;
		public bool _startsOnEvent;
		protected Type _targetAttributeType;
		/// <summary>
		/// The parent element by default, or the element named by href; it can be null when href
		/// does not resolve.
		/// </summary>
		public CSVGElement _targetElement;
		private ISvgAnimatedString _to;
		protected ISvgAnimatedString _values;

		/// <summary>
		/// The test lists are not kept, so these return null.
		/// </summary>
		public ISvgStringList  requiredExtensions{
			get{
				return null;
			}
		}
		public ISvgStringList  requiredFeatures{
			get{
				return null;
			}
		}
		public ISvgAnimatedString  restart{
			get{
				return _restart;
			}
		}

		/// <summary>
		/// True once any begin entry was "indefinite" or an event reference.
		/// </summary>
		internal bool StartsOnEvent{
			get{
				return _startsOnEvent;
			}
		}

		#region ISVGTests_Members
		//ReadOnly
		public ISvgStringList  systemLanguage{ 
			get{
				return null;
			}
		}
		#endregion
		
		public ISvgElement  targetElement{
			get{
				return _targetElement;
			}
		}
		
		public ISvgAnimatedString  to{
			get{
				return _to;
			}
		}
		/// <summary>
		/// Null until a values attribute is loaded.
		/// </summary>
		public ISvgAnimatedString  values{
			get{
				return _values;
			}
		}
	}
}
