/*
 * Models an SVG image element: it collects x, y, width, height, href and preserveAspectRatio from
 * attributes, then draws the referenced content into that rectangle. LoadSVGElementFromXMLNode
 * fills the base values, LoadValueOnNodeChange writes the animated values and refreshes the
 * bounding box, and Reset copies the base values back into the animated ones. OnDraw resolves href
 * to one of three sources: a local path, a downloaded cache copy or a base64 data URI. It then
 * either imports an .svg file as a child subtree or loads a bitmap, which it scales or crops by
 * the aspect-ratio setting. Loaded content is kept in the owning document's imageCache, keyed by
 * href.animVal, so later draws reuse it.
 */
using System;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Xml;

namespace SVGDOM
{
	///		<remarks>
	///		The ‘image’ element indicates that the contents of a complete file 
	///		are to be rendered into a given rectangle within the current 
	///		user coordinate system.         
	///     </remarks>
	internal class CSVGImageElement:CSVGVisibleShape, ISvgImageElement
	{

		#region ATTRIBUTES
		private ISvgAnimatedLength			_height;
		private ISvgAnimatedString			_href;
		private ISvgAnimatedLength			_width;
		private ISvgAnimatedLength	        _x;
		private ISvgAnimatedLength			_y;
		/// <summary>
		/// Stays null until a preserveAspectRatio attribute is parsed; OnDraw then falls back to
		/// the immediate parent's setting.
		/// </summary>
		private ISvgAnimatedPreserveAspectRatio	_preserveAspectRatio;
		#endregion ATTRIBUTES


		#region IMPLEMENTATION
		/// <summary>
		/// x and width are bound to the horizontal orientation and y and height to the vertical
		/// one, each tied to the owning svg element.
		/// </summary>
		public CSVGImageElement(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc)
			: base(prefix, localName, namespaceURI, doc)
		{
			_preserveAspectRatio = null;
			_x	 = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_y   = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_width = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_height = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_href = new CSVGAnimatedString();
		}


		#region  PROPERTIES
		/// <summary>
		/// Explicit interface member that forwards to the inherited IsEmpty.
		/// </summary>
		bool DOM.IXmlElement.IsEmpty 
		{
			get {return IsEmpty;}
			set {IsEmpty = value;}
		}

		#endregion


		#region SVG LOADING

		/// <summary>
		/// Stores a parsed attribute into the base value; both href and xlink:href feed the same
		/// field. Unrecognized names go to the base class. Any exception, for example from an
		/// unparseable length, is kept in LastException and reported as SVGResult.Exception instead
		/// of propagating.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				switch (attrName)
				{
					case "x":
						_x.baseVal.valueAsString = attrValue;
						break;
					case "y":
						_y.baseVal.valueAsString = attrValue;
						break;
					case "width":
						_width.baseVal.valueAsString = attrValue;
						break;
					case "height":
						_height.baseVal.valueAsString = attrValue;
						break;
					case "href":
					case "xlink:href":
						_href.baseVal = attrValue;							
						break;
					case "preserveAspectRatio": 
						SetAspectRatio(attrValue);
						break;
					default:
						return base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (System.Exception ex)
			{
				this.LastException = ex;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}

		/// <summary>
		/// Runs after an attribute changes: the base class sees the change first, then the new text
		/// goes into the animated value only, leaving the base value for Reset to restore.
		/// preserveAspectRatio is not re-read here.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange (attributeName, attributeValue);
			switch (attributeName)
			{
				case "x":
					_x.animVal.valueAsString = attributeValue;
					break;
				case "y":
					_y.animVal.valueAsString = attributeValue;
					break;
				case "width":
					_width.animVal.valueAsString = attributeValue;
					break;
				case "height":
					_height.animVal.valueAsString = attributeValue;
					break;
				case "href":
					_href.animVal = attributeValue;
					break;
			}

			// Keeps the inherited _bbox in step with the animated x, y, width and height.
			this.SetBoundingBox();

			return true;
		}


		#endregion

		/// <summary>
		/// Draws nothing when Display or Visibility is hidden. The state returned by
		/// ApplyTransforms is restored on each exit path: the early return for zero opacity, the
		/// normal end and the catch block.
		/// </summary>
		internal override void OnDraw(System.Drawing.Graphics g)
		{
			if (this.Display != SVGDOM.objectVisibilityType.VISIBILITY_HIDDEN && this.Visibility != SVGDOM.objectVisibilityType.VISIBILITY_HIDDEN)
			{
				GraphicsState einState = null;
				try
				{
					einState = this.ApplyTransforms(this, g);
					float opacity = this.Opacity;
					if ((this.Visibility == SVGDOM.objectVisibilityType.VISIBILITY_HIDDEN) || (0f == opacity))
					{
						if (einState != null)
						{
							g.Restore(einState);
						}
						return;
					}
					// Resolves the reference in order. Text containing base64, or an existing
					// local path, is used as is. Text starting with http is downloaded. Anything
					// else is joined to the referrer's base path and downloaded only when that
					// combined path is not a local file.
					string file = href.animVal;
					bool bLoadFromWeb = false;
					CSVGDocument doc = this.OwnerDocument as CSVGDocument;

					if ((file.IndexOf("base64") == -1) && !System.IO.File.Exists(file))
					{
						if (href.animVal.IndexOf("http") == 0)
						{
							bLoadFromWeb = true;
						}
						else
						{
							file = MiscWeb.BasePathFromString (doc.referrer) + file;
							bLoadFromWeb = !System.IO.File.Exists(file);
						}
					}

					if (bLoadFromWeb)
					{
					 	// The download is cached locally, and that local path replaces
					 	// href.animVal, so the cache key and later lookups use the local copy.
					 	file = MiscWeb.CacheURL (file, doc.proxyUrl, doc.proxyUserName, doc.proxyPassword);
						href.animVal = file;
					}

					// Upper-casing makes the extension test case-insensitive; the upper-cased path
					// is also what gets loaded below.
					file = file.ToUpper();
					if (file.EndsWith(".SVG"))
					{
						if (!doc.imageCache.Contains(href.animVal))
						{
							// The .svg file is parsed with XmlResolver set to null, so no external
							// DTDs or entities are fetched. Its root is then imported into this
							// document and appended as a child.
							XmlDocument imageFile = new XmlDocument();
							imageFile.XmlResolver = null;
							imageFile.Load(file);
							XmlNode node = this.OwnerDocument.ImportNode(imageFile.DocumentElement, true);
							XmlNode importedNode = this.AppendChild(node);
							// Reset runs over this element and the new subtree, which also copies
							// href.baseVal back into href.animVal; the next line restores the
							// resolved path so it can serve as the cache key.
							this.Reset();

							href.animVal = file;
							ISvgSvgElement svgElement = importedNode as ISvgSvgElement;
							// Sizes the imported root to this element's width and height; if the
							// root is not an ISvgSvgElement the as-cast yields null and the
							// dereference throws into the outer catch.
							svgElement.width.animVal.value = this.width.animVal.value;
							svgElement.height.animVal.value = this.height.animVal.value;

							if (doc.imageCache.ContainsKey(href.animVal))
							{
								doc.imageCache[href.animVal] = importedNode;
							}
							else
							{
								doc.imageCache.Add(href.animVal, importedNode);
							}
						}

						// The child subtree is drawn translated to x, y inside its own saved
						// state.
						GraphicsState gs = g.Save();
						g.TranslateTransform(x.animVal.value, y.animVal.value);
						if (HasChildNodes) 
						{
							Draw (this, g);
						}
						g.Restore(gs);
					}
					else
					{
						// Setting Matrix33 of an identity color matrix scales each pixel's alpha
						// by the element opacity, so 0.5 draws the bitmap half transparent.
						ImageAttributes imageAttr = new ImageAttributes();
						ColorMatrix imageMatrix = new ColorMatrix();
						imageMatrix.Matrix33 = opacity;
						imageAttr.SetColorMatrix(imageMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
						Bitmap bmp = null;
	
						if (doc.imageCache.Contains(href.animVal))
						{
							bmp = (Bitmap)doc.imageCache[href.animVal];
						}
						else
						{
							//check if this is a base64 embedded image
							if (href.animVal.IndexOf("data:") != -1)
							{
								// For a URI such as data:image/png;base64,<payload>, b64 is 15 and
								// endHeader is 5. Remove(0, 22) strips everything through the
								// comma after base64, leaving only the payload to decode, and
								// Substring(11, 3) below yields png as the file extension.
								file = href.animVal;
								int b64 = file.IndexOf("base64");
								int endHeader = file.IndexOf("image/");

								if (endHeader == -1)
								{
									endHeader = file.IndexOf("metafile");
								}

								file = file.Remove(0, b64+7);

								byte[] mybinary = Convert.FromBase64CharArray(file.ToCharArray(), 0, file.Length);								
	

								System.IO.MemoryStream ms = new System.IO.MemoryStream(mybinary);

								// data:metafile URIs carry no image/ type, so they are given the
								// wmf extension.
								if (this.href.animVal.StartsWith("data:metafile"))
								{
									file = "wmf";
								}
								else
								{
									file = href.animVal.Substring(endHeader+6, b64-endHeader-7); 																
								}

								ms.Close();

								//attempt to load from temp
								try
								{
									// The decoded bytes are written to a temp file named from
									// Environment.TickCount plus the extension, and the Bitmap is
									// created from that file. A failure is only written to the
									// console, leaving bmp null so the later bmp.Width read throws
									// into the outer catch.
									file = System.IO.Path.GetTempPath()+Environment.TickCount.ToString()+"."+file;

									FileStream msMyFile = new FileStream(file, FileMode.Create, FileAccess.Write);
									msMyFile.Write(mybinary, 0, mybinary.Length);
									msMyFile.Close();
									bmp = new Bitmap(file);
								}							
								catch (Exception ex)
								{
									Console.WriteLine("{0}", ex.Message);					
								}
							}
							else
							{
								// Loads from href.animVal when that names an existing file,
								// otherwise from the resolved path. Copying into a new Bitmap and
								// disposing the original releases the file that Image.FromFile
								// holds open.
								Bitmap rawBmp = null;
								if (System.IO.File.Exists(href.animVal))
								{
									rawBmp = (Bitmap)Image.FromFile(href.animVal);
								}
								else
								{
									rawBmp = (Bitmap)Image.FromFile(file);
								}
								bmp = new Bitmap(rawBmp);
								rawBmp.Dispose();
								rawBmp = null;
							}
							// Caches the result under href.animVal so later draws skip decoding
							// and file access.
							doc.imageCache.Add(href.animVal, bmp);
						}

						// Child nodes are drawn before the bitmap, so the bitmap paints over them.
						if (HasChildNodes) 
						{
							Draw (this, g);
						}

						// screenRect is the destination truncated to whole pixels and imgRect the
						// full source bitmap; the alignment cases below shrink or shift one of
						// them.
						Rectangle screenRect = new Rectangle ((int)x.animVal.value, (int)y.animVal.value, (int)width.animVal.value, (int)height.animVal.value);
						Rectangle imgRect = new Rectangle (0, 0, bmp.Width, bmp.Height);
                        float aspectRatio = 1.0f;
						ISvgAnimatedPreserveAspectRatio par = preserveAspectRatio;

						// Without its own attribute the element borrows preserveAspectRatio from
						// the immediate parent only, because the loop ends after its first pass.
						// If that parent is not an ISvgFitToViewBox, par stays null and the image
						// is stretched.
						if (par == null)
						{
							System.Xml.XmlNode tempParent = this.ParentNode;
							while (tempParent != null)
							{
                                ISvgFitToViewBox tempSVG  = tempParent as ISvgFitToViewBox;
								if (tempSVG != null)
								{
									par = tempSVG.preserveAspectRatio;
								}
								break;
							}
						}

						if (par != null)
						{
							// Only xMinYMin, xMidYMid and xMaxYMax adjust the rectangles; any
							// other align value, including none, leaves the image stretched over
							// screenRect. Within each case the branch is chosen by the screen
							// rectangle's shape, not the bitmap's.
							switch (par.animVal.align)
							{
								case SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMINYMIN :
									// Meet keeps the screen's shorter side and derives the other
									// from the bitmap's proportions: a 200x100 area with a 20x40
									// bitmap gives ratio 0.5 and becomes 50x100, anchored at the
									// top-left.
									if (par.animVal.meetOrSlice != SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE)
									{
										//make sure image is scaled (height); width remains constant
										if (screenRect.Width > screenRect.Height)
										{
											aspectRatio = imgRect.Width/(float)imgRect.Height; 
											screenRect.Width = (int) (screenRect.Height*aspectRatio);
										}
										else
										{
											aspectRatio = imgRect.Height/(float)imgRect.Width; 
											screenRect.Height = (int) (screenRect.Width*aspectRatio);
										}
									}
									else
									{
										//make sure image is cropped
										if (screenRect.Width > screenRect.Height)
										{
											// Slice instead trims the source to the screen's
											// proportions: a 200x100 area gives ratio 2, so an
											// 80x80 bitmap is cropped to 80x40 from its top-left
											// corner.
											aspectRatio = screenRect.Width/(float)screenRect.Height; 
											imgRect.Height = (int) (imgRect.Width/aspectRatio);
										}
										else
										{
											aspectRatio = screenRect.Height/(float)screenRect.Width; 
											imgRect.Width = (int) (imgRect.Height/aspectRatio);
										}
									}
								break;
								case SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMIDYMID :
									if (par.animVal.meetOrSlice != SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE)
									{
										//make sure image is scaled (height); width remains constant
										if (screenRect.Width > screenRect.Height)
										{
											// The mid variant centres the fitted rectangle in the
											// leftover space: 200x100 with a 20x40 bitmap yields
											// width 50 and delta 150, so X moves right by 75.
											float delta = screenRect.Width;
											
											aspectRatio = imgRect.Width/(float)imgRect.Height; 
											screenRect.Width = (int) (screenRect.Height*aspectRatio);
											
											delta -= screenRect.Width;
											screenRect.X += (int)delta / 2;
										}
										else
										{
											float delta = screenRect.Height;
											
											aspectRatio = imgRect.Height/(float)imgRect.Width; 
											screenRect.Height = (int) (screenRect.Width*aspectRatio);

											delta -= screenRect.Height;
											screenRect.Y += (int)delta / 2;
										}
									}
									else
									{
										//make sure image is cropped
										if (screenRect.Width > screenRect.Height)
										{
											// Cropping is centred too: an 80x80 bitmap for a
											// 200x100 area is cut to height 40, and the source
											// window moves down by 20.
											float delta = imgRect.Height;

											aspectRatio = screenRect.Width/(float)screenRect.Height; 
											imgRect.Height = (int) (imgRect.Width/aspectRatio);

											delta -= imgRect.Height;
											imgRect.Y += (int)delta / 2;
										}
										else
										{
											float delta = imgRect.Width;

											aspectRatio = screenRect.Height/(float)screenRect.Width; 
											imgRect.Width = (int) (imgRect.Height/aspectRatio);

											delta -= imgRect.Width;
											imgRect.X += (int)delta / 2;
										}
									}
									break;
								case SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMAXYMAX :
									if (par.animVal.meetOrSlice != SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE)
									{
										//make sure image is scaled (height); width remains constant
										if (screenRect.Width > screenRect.Height)
										{
											// The max variant shifts by the whole leftover,
											// aligning the fitted rectangle to the right or bottom
											// edge; its slice branch likewise takes the source
											// window from the bitmap's bottom or right end.
											float delta = screenRect.Width;
											
											aspectRatio = imgRect.Width/(float)imgRect.Height; 
											screenRect.Width = (int) (screenRect.Height*aspectRatio);
											
											delta -= screenRect.Width;
											screenRect.X += (int)delta;
										}
										else
										{
											float delta = screenRect.Height;
											
											aspectRatio = imgRect.Height/(float)imgRect.Width; 
											screenRect.Height = (int) (screenRect.Width*aspectRatio);

											delta -= screenRect.Height;
											screenRect.Y += (int)delta;
										}
									}
									else
									{
										//make sure image is cropped
										if (screenRect.Width > screenRect.Height)
										{
											float delta = imgRect.Height;

											aspectRatio = screenRect.Width/(float)screenRect.Height; 
											imgRect.Height = (int) (imgRect.Width/aspectRatio);

											delta -= imgRect.Height;
											imgRect.Y += (int)delta;
										}
										else
										{
											float delta = imgRect.Width;

											aspectRatio = screenRect.Height/(float)screenRect.Width; 
											imgRect.Width = (int) (imgRect.Height/aspectRatio);

											delta -= imgRect.Width;
											imgRect.X += (int)delta;
										}
									}break;
								}	
							}
						
						// The source window imgRect is mapped onto screenRect in pixel units with
						// the opacity attributes applied.
						if (par != null && par.animVal.align == SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_NONE)
						{
							g.DrawImage(bmp, screenRect, imgRect.X, imgRect.Y, imgRect.Width, imgRect.Height, 
								GraphicsUnit.Pixel, imageAttr);
						}
						else
						{
							g.DrawImage(bmp, screenRect, imgRect.X, imgRect.Y, imgRect.Width, imgRect.Height, 
								GraphicsUnit.Pixel, imageAttr);
						}
					}
					if (einState != null)
					{
						g.Restore(einState);
					}
				}
				catch (Exception ex)
				{
					this.LastException = ex;
					if (einState != null)
					{
						g.Restore(einState);
					}
				}
			}

		}

		/// <summary>
		/// Maps the point into local coordinates, then tests it against the animated x, y, width
		/// and height rectangle; the aspect-ratio adjustment made while drawing plays no part.
		/// </summary>
		public override bool PointInElement(PointF pt)
		{
		
			pt = TransformPoint (pt);
		   
			RectangleF bbox = new RectangleF(_x.animVal.value, _y.animVal.value,  _width.animVal.value, _height.animVal.value);
			return bbox.Contains(pt.X, pt.Y);
		}

		/// <summary>
		/// Returns the animated values to their base values, including the aspect ratio when one
		/// was parsed. It then refreshes the bounding box and resets each element child, so an
		/// imported svg subtree is reset as well.
		/// </summary>
		internal override void Reset()
		{
			base.Reset();
			_height.animVal.value = _height.baseVal.value;
			_width.animVal.value = _width.baseVal.value;
			_x.animVal.value = _x.baseVal.value;
			_y.animVal.value = _y.baseVal.value;
			_href.animVal = _href.baseVal;
			if (_preserveAspectRatio != null)
			{
				_preserveAspectRatio.animVal.align = _preserveAspectRatio.baseVal.align;
				_preserveAspectRatio.animVal.meetOrSlice = _preserveAspectRatio.baseVal.meetOrSlice;
			}

			SetBoundingBox();

			foreach (XmlNode node in this.ChildNodes)
			{
                CSVGElement el = node as CSVGElement;
				if (el != null)
				{
					el.Reset();
				}
			}
		}
		/// <summary>
		/// Replaces any earlier setting and searches the text for keywords rather than parsing
		/// tokens. meet wins over slice when both appear. Among the align keywords the later check
		/// wins, so xMaxYMax overrides xMidYMid, which overrides xMinYMin, which overrides none.
		/// Matching is case-sensitive; if nothing matches, align keeps the new object's initial
		/// value.
		/// </summary>
		private void SetAspectRatio(string desc)
		{
			_preserveAspectRatio = new CSVGAnimatedPreserveAspectRatio();
			//parse description

			if ( (desc.LastIndexOf("meet") != -1))
			{
				_preserveAspectRatio.baseVal.meetOrSlice = SVGMeetOrSliceType.SVG_MEETORSLICE_MEET;
			}
			else if ( (desc.LastIndexOf("slice") != -1))			
			{
				_preserveAspectRatio.baseVal.meetOrSlice = SVGMeetOrSliceType.SVG_MEETORSLICE_SLICE;
			}

			if ( (desc.LastIndexOf("none") != -1))			
			{
				_preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_NONE;
			}

			if ( (desc.LastIndexOf("xMinYMin") != -1))			
			{
				_preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMINYMIN; 
			}

			if ( (desc.LastIndexOf("xMidYMid") != -1))			
			{
				_preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMIDYMID;
			}

			if ( (desc.LastIndexOf("xMaxYMax") != -1))			
			{
				_preserveAspectRatio.baseVal.align = SVGPreserveAspectRatioType.SVG_PRESERVEASPECTRATIO_XMAXYMAX;
			}	
		}

		/// <summary>
		/// Copies the animated geometry into the inherited _bbox.
		/// </summary>
		private void SetBoundingBox()
		{
			_bbox.X = x.animVal.value;
			_bbox.Y = y.animVal.value;
			_bbox.Width = width.animVal.value;
			_bbox.Height = height.animVal.value;
		}

		#region SVGImageElement Members

		public ISvgAnimatedLength height
		{
			get
			{
				return _height;
			}
		}

		public ISvgAnimatedString href
		{
			get
			{
				return _href;
			}
		}

		public ISvgAnimatedPreserveAspectRatio preserveAspectRatio
		{
			get
			{
				return _preserveAspectRatio;
			}
		}

		public ISvgAnimatedLength width
		{
			get
			{
				return _width;
			}
		}

		public ISvgAnimatedLength x
		{
			get
			{
				return _x;
			}
		}

		public ISvgAnimatedLength y
		{
			get
			{
				return _y;
			}
		}

		#endregion


		#endregion IMPLEMENTATION
	}


}
