/*
 * Builds a tree of SVG node objects from markup and keeps the state a viewer needs while it runs.
 * CreateElement maps each element name to its own node type and records the root svg element. The
 * two Load overloads read a local file, a web resource, a gzip-compressed file or a stream. If the
 * parser rejects the text, they repair it and parse again, then rewrite the tree through a
 * stylesheet built from CSS and through an optional user XSL file. After loading, node events add
 * changed parents to a dirty list, replay attributes into new SVG elements and notify listeners
 * once DocumentLoaded is true. SaveAsExecutable compiles a standalone viewer program that carries
 * the current markup.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.Drawing;
using System.Drawing.Text;
using ICSharpCode.SharpZipLib.GZip;using System.Collections;
using System.Resources;
using System.Security.Cryptography;
using System.Text;
using System.IO;
using System.Windows.Forms;
using SVGDOM.Extended;
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;
using System.Reflection;
using Microsoft.CSharp;
using System.Text.RegularExpressions;
using System.Security.Policy;


namespace SVGDOM
{
	/// <summary>
	/// Serves as both the SVG document and the generic XML document. The explicit interface members
	/// at the end forward to the XmlDocument members of the same name.
	/// </summary>
	internal class CSVGDocument : DOM.CDocument, ISvgDocument, DOM.IDocument, DOM.INode, DOM.IXmlDocument, DOM.IXmlNode, SVGDOM.Extended.IDocumentEvents, ISvgEvents, IDisposable
	{

		
		/// <summary>
		/// The svg element created most recently. Every element created after it, in creation
		/// order, gets it as its owner.
		/// </summary>
		private CSVGSVGElement _currentSVGSVGElement;
		protected float _screenResDpi;
		/// <summary>
		/// The viewport size is copied onto the first svg element created after _rootElement is
		/// cleared.
		/// </summary>
		protected float _viewportHeight;
		protected float _viewportWidth;
		/// <summary>
		/// An empty string means no extra transform. The Load overloads read its Length, so it must
		/// not be null.
		/// </summary>
		protected string _xslTransformPath;
		internal CompilerParameters compileParmeters;
		/// <summary>
		/// False while a load is running. While false, OnDocumentContentChanged raises nothing and
		/// inserted elements are not Reset.
		/// </summary>
		internal bool DocumentLoaded;
		/// <summary>
		/// CreateElement sets this for animate, set, animateMotion, animateColor and mpath. Both
		/// Load overloads clear it, but LoadXml does not.
		/// </summary>
		internal bool HasAnimationElements;
		internal object scriptHost;
		internal long SecurityLevel;
		internal Control SVGUserControl;
		
		private SvgWindow _window;
		internal bool ForceFit;
		internal Hashtable collectedIds; 
		
		/// <summary>
		/// Handlers are wired here, before any load, so the nodes the parser creates already pass
		/// through them.
		/// </summary>
		public CSVGDocument(float ScreenResDpi, float viewportWidth, float viewportHeight, string xslTransformPath)
		{
			_screenResDpi = ScreenResDpi;
			_viewportWidth = viewportWidth;
			_viewportHeight = viewportHeight;
			_xslTransformPath = xslTransformPath;
			this.NodeInserted += new XmlNodeChangedEventHandler(SVGNodeInserted);
			this.NodeChanged += new XmlNodeChangedEventHandler(SVGNodeChanged);
			// A removal marks the drawing dirty as a change does, so it is repainted.
			this.NodeRemoved += new XmlNodeChangedEventHandler(SVGNodeChanged);
		}
		/// <summary>
		/// Raises SVGUnLoad first and then DocumentChanging, which takes no arguments. Each is
		/// raised only if it has subscribers.
		/// </summary>
		public void Dispose()
		{
			this.FireDocumentUnloaded();
			if (DocumentChanging != null)
			{
				DocumentChanging();
			}
		}
		
		/// <summary>
		/// Picks the node type from localName alone and ignores namespaceURI. The match is
		/// case-sensitive, so "Rect" becomes a plain CSVGElement, as does any name not listed. "g"
		/// and "switch" share one type.
		/// </summary>
		public override XmlElement CreateElement (string prefix,string localName,string namespaceURI) 
		{
			CSVGElement elementObject = null;
			switch(localName) 
			{
				case "path":
				elementObject=new CSVGPathElement(prefix,localName,namespaceURI,this);
				break;
				case "clipPath":
				elementObject=new SvgClipPathElement(prefix,localName,namespaceURI,this);
				break;
				case "text":
				elementObject=new CSVGTextElement(prefix,localName,namespaceURI,this);
				break;
				case "g":
				case "switch":
				elementObject=new CSVGGElement(prefix,localName,namespaceURI,this);
				break;
				// Every svg element becomes the current owner. Only the first one created after a
				// reset becomes the root and takes the viewport size.
				case "svg":
				elementObject=new CSVGSVGElement(prefix,localName,namespaceURI,this);
				this._currentSVGSVGElement = elementObject as CSVGSVGElement;
				if(_rootElement == null)
				{
					_rootElement = elementObject as CSVGSVGElement;
					_rootElement.viewport.width = _viewportWidth; 
					_rootElement.viewport.height = _viewportHeight;
				}
				break;
				case "polyline":
				elementObject=new CSVGPolylineElement(prefix,localName,namespaceURI,this);
				break;
				case "rect":
				elementObject=new CSVGRectElement(prefix,localName,namespaceURI,this);
				break;
				case "ellipse":
				elementObject=new CSVGEllipseElement(prefix,localName,namespaceURI,this);
				break;
				case "circle":
				elementObject=new CSVGCircleElement(prefix,localName,namespaceURI,this);
				break;
				case "line":
				elementObject=new CSVGLineElement(prefix,localName,namespaceURI,this);
				break;
				case "polygon":
				elementObject=new CSVGPolygonElement(prefix,localName,namespaceURI,this);
				break;
				case "a":
				elementObject=new CSVGAElement(prefix,localName,namespaceURI,this);
				break;
				case "image":
				elementObject=new CSVGImageElement(prefix,localName,namespaceURI,this);
				break;
				case "animate":
				elementObject=new CSVGAnimateElement(prefix,localName,namespaceURI,this);
				this.HasAnimationElements = true;
				break;
				case "set":
				elementObject=new CSVGSetElement(prefix,localName,namespaceURI,this);
				this.HasAnimationElements = true;
				break;
				case "tspan":
				elementObject=new CSVGTSpanElement(prefix,localName,namespaceURI,this);
				break;
				case "defs":
				elementObject=new CSVGDefElement(prefix,localName,namespaceURI,this);
				break;
				case "style":
				elementObject=new CSVGStyleElement(prefix,localName,namespaceURI,this);
				break;
				case "linearGradient":
				elementObject=new CSVGLinearGradientElement(prefix,localName,namespaceURI,this);
				break;
				case "radialGradient":
				elementObject=new CSVGRadialGradientElement(prefix,localName,namespaceURI,this);
				break;
				case "stop":
				elementObject=new CSVGStopElement(prefix,localName,namespaceURI,this);
				break;
				case "script":
				elementObject=new CSVGScriptElement(prefix,localName,namespaceURI,this);
				break;
				case "pattern":
				elementObject=new CSVGPatternElement(prefix,localName,namespaceURI,this);
				break;
				case "tref":
				elementObject=new CSVGTRefElement(prefix,localName,namespaceURI,this);
				break;
				case "animateMotion":
				elementObject=new CSVGAnimateMotionElement(prefix,localName,namespaceURI,this);
				this.HasAnimationElements = true;
				break;
				case "animateColor":
				elementObject=new CSVGAnimateColor(prefix,localName,namespaceURI,this);	
				this.HasAnimationElements = true;
				break;
				case "mpath":
				elementObject=new CSVGMPathElement(prefix,localName,namespaceURI,this);	
				this.HasAnimationElements = true;
				break;
				case "symbol":
				elementObject=new CSVGSymbolElement(prefix,localName,namespaceURI,this);	
				break;
				case "page":
				elementObject=new CSVGPageElement(prefix,localName,namespaceURI,this);	
				break;
				case "pageSet":
				elementObject=new CSVGPageSetElement(prefix,localName,namespaceURI,this);	
				break;
				case "marker":
				elementObject=new CSVGMarkerElement(prefix,localName,namespaceURI,this);	
				break;
				case "animateTransform":
				elementObject=new CSVGAnimateTransformElement(prefix,localName,namespaceURI,this);	
				break;
				case "audio":
				elementObject=new CSVGAudioElement(prefix,localName,namespaceURI,this);	
				break;
				case "video":
				elementObject=new CSVGVideoElement(prefix,localName,namespaceURI,this);	
				break;
				case "webrequest":
				elementObject=new CWebRequestElement(prefix,localName,namespaceURI,this);	
				break;
				case "assemblycall":
				elementObject=new CAssemblyCall(prefix,localName,namespaceURI,this);	
				break;
				case "foreignObject":
				elementObject=new CSVGForeignObjectElement(prefix,localName,namespaceURI,this);	
				break;
				case "use":
				elementObject=new CSVGUseElement(prefix,localName,namespaceURI,this);	
				break;
				case "view":
				elementObject=new CSVGViewElement(prefix,localName,namespaceURI,this);	
				break;
				case "metadata":
				elementObject=new CSVGMetadataElement(prefix,localName,namespaceURI,this);	
				break;
				default:
				elementObject=new CSVGElement(prefix,localName,namespaceURI,this);
				break;
			} // switch(localName)
			if(elementObject != null)
			{
				// For an svg element the owner is the element itself, because
				// _currentSVGSVGElement was set to it just above.
				elementObject.SetOwnerSVGSVGElement(_currentSVGSVGElement);
				return(elementObject);
			}
			return(new DOM.CElement(prefix,localName,namespaceURI,this.OwnerDocument));
		}
		
		public override XmlText CreateTextNode (string text)
		{
			return(this.createTextNode(text) as XmlText);
			
		}
		/// <summary>
		/// Also used by the Load overloads as the reparse step after a repair, so it must clear the
		/// id cache and root as it does here. Font size and HasAnimationElements are left as they
		/// are.
		/// </summary>
		public override void LoadXml(string xml)
		{
			imageCache.Clear();
			elementIdHashTable.Clear();
			DocumentLoaded = false;
			XmlResolver = null;
			this._rootElement = null; 
			elementIdHashTable.Clear();
			base.LoadXml(xml);
			DocumentLoaded = true;
		}

		/// <summary>
		/// Resolves the name, reads it as plain or gzip-compressed SVG, repairs and reparses on
		/// xlink or xml errors, applies the CSS-derived XSL and the user XSL, then sets the title
		/// and queues the root for drawing.
		/// </summary>
		public override void Load(string filename)
		{
			DocumentLoaded = false;
			PreserveWhitespace = false;
			HasAnimationElements = false; 
			imageCache.Clear();
			filename = filename.Trim();
			// A fragment is dropped before reading. For example, "doc.svg#view" becomes "doc.svg".
			int r = filename.IndexOf('#');
			if (r != -1)
			{
				filename = filename.Substring(0, r);
			}
			// A relative name is joined to the folder part of the referrer. For example, referrer
			// "dir/a.svg" and name "b.svg" give "dir/b.svg". If the referrer holds no '/', r is
			// -1, Substring(0, 0) is empty and the name is unchanged.
			if (filename.LastIndexOf(':') == -1 && filename.StartsWith("http") == false && _referrer.Length > 0)
			{
				r = _referrer.LastIndexOf('/');
				filename = _referrer.Substring(0, r + 1) + filename;
			}
			
			// reset font size
			CSVGLength.currentFontSize =  CSVGLength.DEFAULTFONTSIZE;
			this.elementIdHashTable.Clear();
			// Raised for the duration of the load and set back to Normal near the end of this
			// method.
			System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.AboveNormal;
			XmlResolver = null;
			this._rootElement = null; 
			elementIdHashTable.Clear();

			// Only the all-lowercase and all-uppercase ".svgz" suffixes are treated as compressed.
			if (!(filename.EndsWith(".svgz") || filename.EndsWith(".SVGZ")))
			{
				Stream stream = null;
				System.Net.WebResponse response = null;
				try
				{
					//Load File into Stream
					if (filename.LastIndexOf(':') == -1 && filename.StartsWith("http") == false)
					{
						FileInfo fi = new FileInfo(filename);
						filename = fi.FullName;
					}
					System.Net.WebRequest  webRequest = System.Net.WebRequest.Create(filename);
					// The timeout is in milliseconds, so a request may take 15 seconds.
					webRequest.Timeout  = 15000;
					// A proxy is used only when proxyUrl is set. Credentials are added only when a
					// user name is set.
					if (_proxyUrl.Length > 0)
					{
						System.Net.WebProxy  proxy = new System.Net.WebProxy();
						proxy.Address = new Uri(_proxyUrl);
						if (_proxyUserName.Length > 0)
						{
							proxy.Credentials = new System.Net.NetworkCredential(_proxyUserName, _proxyPassword);
						}
						webRequest.Proxy = proxy;
					}
					// The referrer becomes this file's folder, so later relative loads and
					// ChangeDocument resolve against it.
					if (filename.LastIndexOf('/') > 0 || filename.LastIndexOf('\\') > 0)
					{
						_referrer = MiscWeb.BasePathFromString(filename);
					}

					response  = webRequest.GetResponse();
					stream = response.GetResponseStream();
					base.Load(stream);
					stream.Close();
					response.Close();
				}

				catch (Exception ex)
				{
					string s = ex.Message;
					if (stream!=null)
						stream.Close();
					if (response!=null)
						response.Close();
					// Only errors whose message mentions xlink or the quoted word xml are
					// repaired. Any other error is thrown on.
					if (s.IndexOf("xlink") == -1 && s.IndexOf("\"xml\"") == -1)
					{
						throw ex;
					}
					string strXml = "";
					bool blTempFile = false;
					// A name containing "http" anywhere is downloaded to a cache file first,
					// because File.OpenText needs a local path. That file is deleted after
					// reading.
					if (filename.IndexOf("http") != -1)
					{
						filename = MiscWeb.CacheURL(filename, _proxyUrl, _proxyUserName, _proxyPassword);
						blTempFile = true;
					}
					using (StreamReader sr = File.OpenText(filename))
					{
						strXml = sr.ReadToEnd();
					}
					// Without the "xml" text, the error is taken as a missing xlink prefix. The
					// declaration is inserted just after "<svg " at index r + 5. For example, with
					// "<svg width='1'>" at 0, it lands before "width".
					if (s.IndexOf("\"xml\"") == -1)
					{
						r = strXml.IndexOf("<svg");
						strXml = strXml.Insert(r + 5, "xmlns:xlink='http://www.w3.org/1999/xlink' ");
					}
					else
					{
						// Each <!ENTITY name "value"> declaration is expanded by plain text
						// replacement of every "&name;" in the document. NextMatch keeps scanning
						// the original text, so the replacements do not disturb the iteration.
						string pattern = "<!ENTITY\\s+(?<name>\\w+)\\s+\"(?<value>.+)\">";
						Regex regex = new Regex(pattern, RegexOptions.IgnoreCase);
						for (Match match = regex.Match(strXml); match.Success; match = match.NextMatch())
						{
							strXml = strXml.Replace("&" + match.Groups[1].Value +  ";", match.Groups[2].Value);
						}
					}
					if (blTempFile)
					{
						File.Delete(filename);
					}
					// The root is cleared so the first svg element of the reparsed text becomes
					// the root again.
					this._rootElement = null; 
					this.elementIdHashTable.Clear();		
					LoadXml(strXml);
				}
			}
			else
			{
				bool blTempFile = false;
				string tempName = filename;
				// A name that is not an existing local file is treated as remote and downloaded to
				// a cache file, which is deleted at the end.
				if (!File.Exists(tempName))
				{

					tempName = MiscWeb.CacheURL(tempName, _proxyUrl, _proxyUserName, _proxyPassword);
					blTempFile = true; 
				}
				// The whole decompressed content is copied into memory, so the repair below can
				// read it again from the start.
				Stream s = new GZipInputStream(File.OpenRead(tempName));
				MemoryStream mems = new MemoryStream();
				int size = 2048;
				byte[] b = new byte[2048];
				while (true)
				{
					size = s.Read(b, 0, size);
					if (size > 0)
						mems.Write(b, 0, size);
					else
						break;
				}
				s.Close();
				mems.Seek(0, SeekOrigin.Begin);
				try
				{
					base.Load(mems);
				}
				catch (Exception ex)
				{
					string s1 = ex.Message;
					if (s1.IndexOf("xlink") == -1 && s1.IndexOf("\"xml\"") == -1)
					{
						throw ex;
					}
					string strXml = "";
					bool blTempFile1 = false;
					if (filename.IndexOf("http") != -1)
					{
						filename = MiscWeb.CacheURL(filename, _proxyUrl, _proxyUserName, _proxyPassword);
						blTempFile1 = true;
					}
					// The text to repair comes from the decompressed bytes in memory, not from the
					// downloaded file.
					mems.Seek(0, SeekOrigin.Begin);
					using (StreamReader sr = new StreamReader(mems))
					{
						strXml = sr.ReadToEnd();
					}
					if (s1.IndexOf("\"xml\"") == -1)
					{
						r = strXml.IndexOf("<svg");
						strXml = strXml.Insert(r + 5, "xmlns:xlink='http://www.w3.org/1999/xlink' ");
					}
					else
					{
						string pattern = "<!ENTITY\\s+(?<name>\\w+)\\s+\"(?<value>.+)\">";
						Regex regex = new Regex(pattern, RegexOptions.IgnoreCase);
						for (Match match = regex.Match(strXml); match.Success; match = match.NextMatch())
						{
							strXml = strXml.Replace("&" + match.Groups[1].Value +  ";", match.Groups[2].Value);
						}
					}
					if (blTempFile1)
					{
						File.Delete(filename);
					}
					this._rootElement = null; 
					this.elementIdHashTable.Clear();
					LoadXml(strXml);
				}
				mems.Close();
				if (blTempFile)
				{
					File.Delete(tempName);
				}
			}
			// Style elements are turned into an XSL stylesheet. The document is transformed and
			// loaded again from the output, which replaces the tree. This happens before the user
			// XSL, which then sees the styled result.
			if (GetElementsByTagName("style").Count > 0)
			{
				CSS2Xsl.Css2Xsl Css2Xsl = new CSS2Xsl.Css2Xsl();
				Css2Xsl.Initialize(this);
				IXPathNavigable styleSheet = Css2Xsl.CreateXSL();
				XslTransform t = new XslTransform();
				t.Load(styleSheet, null, null);
				Stream outXslt = new MemoryStream();
				t.Transform(this, null, outXslt, null);
				outXslt.Seek(0, SeekOrigin.Begin);
				this._rootElement = null; 
				this.elementIdHashTable.Clear();
				base.Load(outXslt);
				outXslt.Close();
			}
			// The user stylesheet runs last, on whatever the earlier steps produced, and its
			// output becomes the document.
			if (_xslTransformPath.Length > 0)
			{
				XslTransform t = new XslTransform();
				t.Load(_xslTransformPath);
				Stream outXslt = new MemoryStream();
				t.Transform(this, null, outXslt, null);
				outXslt.Seek(0, SeekOrigin.Begin);
				this._rootElement = null; 
				this.elementIdHashTable.Clear();
				base.Load(outXslt);
				outXslt.Close();
			}
			System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Normal;

			// The title falls back to BaseURI when the document has no title element. Otherwise it
			// is the text of the first title element in document order, at any depth.
			_title = BaseURI;
			XmlNodeList titles = GetElementsByTagName("title");
			if (titles.Count > 0)
			{
				_title = titles[0].InnerText;
			}
			// Queuing the root marks the whole drawing as needing a first paint.
			this.dirtyElementList.Add(this._rootElement);
			DocumentLoaded = true;
		}

		/// <summary>
		/// Same steps as the path overload, without fragment stripping, path resolution, proxy use
		/// or a referrer change.
		/// </summary>
		public override void Load(Stream stream)
		{
			DocumentLoaded = false;
			PreserveWhitespace = false;
			HasAnimationElements = false; 
			imageCache.Clear();
			elementIdHashTable.Clear();
			// reset font size
			CSVGLength.currentFontSize =  CSVGLength.DEFAULTFONTSIZE;
			System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.AboveNormal;
			XmlResolver = null;
			this._rootElement = null; 
			this.elementIdHashTable.Clear();
			// A stream that cannot seek is read into memory first, so that the retry below can read
			// it again from the start.
			if (!stream.CanSeek)
			{
				MemoryStream copy = new MemoryStream();
				stream.CopyTo(copy);
				copy.Seek(0, SeekOrigin.Begin);
				stream = copy;
			}

			try
			{
				// A repair retry needs the stream rewound, which the in-memory copy above makes
				// possible.
				base.Load(stream);
			}
			catch (Exception ex)
			{
				string s = ex.Message;
				if (s.IndexOf("xlink") == -1 && s.IndexOf("\"xml\"") == -1)
				{
					throw ex;
				}
				string strXml = "";
				stream.Seek(0, SeekOrigin.Begin);
				using (StreamReader sr = new StreamReader(stream))
				{
					strXml = sr.ReadToEnd();
				}
				if (s.IndexOf("\"xml\"") == -1)
				{
					int r = strXml.IndexOf("<svg");
					strXml = strXml.Insert(r + 5, "xmlns:xlink='http://www.w3.org/1999/xlink' ");
				}
				else
				{
					string pattern = "<!ENTITY\\s+(?<name>\\w+)\\s+\"(?<value>.+)\">";
					Regex regex = new Regex(pattern, RegexOptions.IgnoreCase);
					for (Match match = regex.Match(strXml); match.Success; match = match.NextMatch())
					{
						strXml = strXml.Replace("&" + match.Groups[1].Value +  ";", match.Groups[2].Value);
					}
				}
				this._rootElement = null; 
				this.elementIdHashTable.Clear();
				LoadXml(strXml);
			}
			if (GetElementsByTagName("style").Count > 0)
			{
				CSS2Xsl.Css2Xsl Css2Xsl = new CSS2Xsl.Css2Xsl();
				Css2Xsl.Initialize(this);
				IXPathNavigable styleSheet = Css2Xsl.CreateXSL();
				XslTransform t = new XslTransform();
				t.Load(styleSheet, null, null);
				Stream outXslt = new MemoryStream();
				t.Transform(this, null, outXslt, null);
				outXslt.Seek(0, SeekOrigin.Begin);
				this._rootElement = null; 
				this.elementIdHashTable.Clear();
				base.Load(outXslt);
				outXslt.Close();
			}
			if (_xslTransformPath.Length > 0)
			{
				XslTransform t = new XslTransform();
				t.Load(_xslTransformPath);
				Stream outXslt = new MemoryStream();
				t.Transform(this, null, outXslt, null);
				outXslt.Seek(0, SeekOrigin.Begin);
				this._rootElement = null; 
				this.elementIdHashTable.Clear();
				base.Load(outXslt);
				outXslt.Close();
			}
			System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Normal;

			_title = BaseURI;
			XmlNodeList titles = GetElementsByTagName("title");
			if (titles.Count > 0)
			{
				_title = titles[0].InnerText;
			}
			this.dirtyElementList.Add(this._rootElement);
			DocumentLoaded = true;
		}
		/// <summary>
		/// Every '#' is removed, so "#a" and "a" find the same element. On a cache miss, every id
		/// attribute in the document is added unless its value is already cached, so the first
		/// element with a duplicate id wins. An id that is still absent costs a full scan on every
		/// call, and the result is then null.
		/// </summary>
		public override XmlElement GetElementById(string elementId)
		{
			elementId = elementId.Replace("#","");
			XmlElement  _xmlElement = this.elementIdHashTable[elementId] as XmlElement;
			if(_xmlElement == null) 
			{
				XmlNodeList xmlNodeList = this.SelectNodes("//*/@id");
				foreach(XmlAttribute xmlAttribute in xmlNodeList) 
				{
					try 
					{
						if(this.elementIdHashTable.ContainsKey(xmlAttribute.@Value) == false) 
						{
							elementIdHashTable.Add(xmlAttribute.@Value,xmlAttribute.OwnerElement);
						}	        
					}
					catch(Exception) 
					{} 
				}	    
			}		
			object _retVal = this.elementIdHashTable[elementId];
			return((_retVal == null) ? null : (DOM.CElement) _retVal);		
		}
		
		/// <summary>
		/// Maps an id value to its element. It is filled lazily by GetElementById and cleared by
		/// every load.
		/// </summary>
		internal Hashtable elementIdHashTable = new Hashtable(); 
		/// <summary>
		/// Cleared at the start of every load, so images from a previous document do not carry
		/// over.
		/// </summary>
		public Hashtable imageCache = new Hashtable();

		private string _title = "";
		/// <summary>
		/// Folder base used to resolve relative names in Load(string) and ChangeDocument. An empty
		/// string turns resolution off in Load(string).
		/// </summary>
		internal String _referrer = "";
		public string title
		{
			get
			{
				return _title;
			}
		}
		/// <summary>
		/// Null from each reset until CreateElement creates the first svg element.
		/// </summary>
		private CSVGSVGElement _rootElement;
		
		public string referrer
		{
			get
			{
				return _referrer;
			}
			set
			{
				_referrer = value;
			}
		}

		/// <summary>
		/// Always null.
		/// </summary>
		public string domain
		{
			get
			{
				return null;
			}
		}
		
		public ISvgSvgElement rootElement
		{
			get
			{
				return _rootElement;
			}
		}

		
		public string URL
		{
			get
			{
				return BaseURI;
			}
		}
		
		/// <summary>
		/// Returns null when the hosting control does not implement ISvgWindow. Being virtual, it
		/// lets a derived document supply another window.
		/// </summary>
		protected virtual ISvgWindow OnGetWindow()
		{
			return SVGUserControl as ISvgWindow;
		}
		
		public ISvgWindow window
		{
			get
			{
				return OnGetWindow();
			}
		}

		public event SVGLoadEventHandler SVGLoad;
		public event SVGUnLoadEventHandler SVGUnLoad;
	
		internal void FireDocumentLoaded()
		{
			if (SVGLoad != null)
				SVGLoad();
		}
		
		internal void FireDocumentUnloaded()
		{
			if (SVGUnLoad != null)
				SVGUnLoad();
		}
		public event DocumentChangedEventHandler DocumentChanged;

		public event DocumentChangingEventHandler DocumentChanging;
	
		public event DocumentContentChangedEventHandler DocumentContentChanged;

		/// <summary>
		/// Also handles removals. Every call adds the changed node's parent to the dirty list. When
		/// that parent is an attribute, its owning SVG element reloads that attribute's name and
		/// current value.
		/// </summary>
		private void SVGNodeChanged(object src, XmlNodeChangedEventArgs args)
		{
			this.dirtyElementList.Add(args.NewParent);
			OnDocumentContentChanged(args.Node);
			XmlAttribute a = args.NewParent as XmlAttribute;
			if (a != null)
			{
				CSVGElement e = a.OwnerElement as CSVGElement;
				if (e != null)
				{
					e.LoadValueOnNodeChange(args.NewParent.Name, args.NewParent.Value);
				}
			}


		}
		// Marked from the UI thread and the animation thread alike.
		internal ArrayList dirtyElementList = ArrayList.Synchronized(new ArrayList());

		/// <summary>
		/// For each inserted SVG element, every attribute is replayed into the element's own
		/// fields. Reset runs only for elements inserted after loading finished.
		/// </summary>
		private void SVGNodeInserted(object src, XmlNodeChangedEventArgs args)
		{	
			OnDocumentContentChanged(args.Node);
			// we set the local variables here 
			if (args.Action == XmlNodeChangedAction.Insert && args.Node.NodeType == XmlNodeType.Element)
			{
				CSVGElement cSVGElement  = args.Node as CSVGElement;
				if (cSVGElement != null)
				{
					foreach (XmlAttribute xmlAttribute in  cSVGElement.Attributes)
					{
						cSVGElement.LoadSVGElementFromXMLNode(xmlAttribute.Name, xmlAttribute.Value.ToString());
					}
					if (this.DocumentLoaded)
						cSVGElement.Reset();
				}
			}
		}
		/// <summary>
		/// Listeners hear nothing until DocumentLoaded is true, so the nodes built during a load
		/// raise no content events.
		/// </summary>
		internal void OnDocumentContentChanged(XmlNode node)
		{
			if (DocumentLoaded == true)
			{
				if (DocumentContentChanged != null)
				{
					DocumentContentChanged(node);
				}
			}
		}
		
		/// <summary>
		/// Writes the markup, encrypted, into "xml.resources" in the current folder. It then
		/// generates and compiles a form that hosts the view control, embeds that resource and
		/// decrypts it at startup. Returns false and shows the compiler messages on failure. On
		/// success it moves the program to exePath and copies the library and its references beside
		/// it.
		/// </summary>
		public bool SaveAsExecutable(string exePath)
		{
		
			FileStream fs = new FileStream("xml.resources",FileMode.OpenOrCreate, FileAccess.Write);

			IResourceWriter rw = new ResourceWriter(fs);

			// The generated reader expects base64 DES cipher text made with the same key string
			// written below. EncryptString and the generated code must agree on key and format.
			string strSrc = MiscStrings.EncryptString(InnerXml, "ENCRYPTION_KEY_PLACEHOLDER");

			rw.AddResource("XMLSRC", strSrc);
			rw.Generate();
			rw.Close();

			string strSource = "";

			strSource="using System;"; 
			StringBuilder sb = new StringBuilder();

			sb.Append("using System;\n"); 

			sb.Append("using System.Windows.Forms;\n"); 

			sb.Append("\n");

			sb.Append("namespace SimpleWindow {\n"); 

			sb.Append("\tpublic class XMLGraphicForm : System.Windows.Forms.Form {\n");
			sb.Append("private SVGVIEW.SVGViewControl svgViewControl1;\n");
			sb.Append("private System.ComponentModel.IContainer components;\n");
			sb.Append("public XMLGraphicForm(){ InitializeComponent();}\n");
			sb.Append("protected override void Dispose( bool disposing ){if( disposing ){if (components != null) {components.Dispose();}}base.Dispose( disposing );}\n");
			sb.Append("[STAThread]\n");
			sb.Append("static void Main(){Application.Run(new XMLGraphicForm());}\n");
			sb.Append("\n"); 
			sb.Append("private void InitializeComponent(){\n");
			sb.Append("this.components = new System.ComponentModel.Container();\n");
			sb.Append("this.svgViewControl1 = new SVGVIEW.SVGViewControl();\n");
			sb.Append("this.SuspendLayout();\n");
			sb.Append("this.svgViewControl1.BackColor = System.Drawing.Color.White;\n");
			sb.Append("this.svgViewControl1.DisableMouseWheel = false;\n");
			sb.Append("this.svgViewControl1.DisablePan = false;\n");
			sb.Append("this.svgViewControl1.DisableZoom = false;\n");
			sb.Append("this.svgViewControl1.Dock = System.Windows.Forms.DockStyle.Fill;\n");
			sb.Append("this.svgViewControl1.IsInternetExplorer = false;\n");
			sb.Append("this.svgViewControl1.License = \"\";\n");
			sb.Append("this.svgViewControl1.Location = new System.Drawing.Point(0, 0);\n");
			sb.Append("this.svgViewControl1.Name = \"svgViewControl1\";\n");
			sb.Append("this.svgViewControl1.Page = 0;\n");
			sb.Append("this.svgViewControl1.proxyPassword = \"\";\n");
			sb.Append("this.svgViewControl1.proxyUrl = \"\";\n");
			sb.Append("this.svgViewControl1.proxyUserName = \"\";\n");
			sb.Append("this.svgViewControl1.RefreshRate = 100;\n");
			sb.Append("this.svgViewControl1.SecurityLevel = ((long)(0));\n");
			sb.Append("this.svgViewControl1.Size = new System.Drawing.Size(792, 573);\n");
			sb.Append("this.svgViewControl1.SuspendMouseEvents = false;\n");
			sb.Append("this.svgViewControl1.TabIndex = 0;\n");
			sb.Append("this.svgViewControl1.XslTransform = \"\";\n");
			sb.Append("this.svgViewControl1.EnableViewSoure = false;\n");
			sb.Append("this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);\n");
			sb.Append("this.ClientSize = new System.Drawing.Size(792, 573);\n");
			sb.Append("this.Controls.Add(this.svgViewControl1);\n");
			sb.Append("this.Name = \"XMLGraphicForm\";\n");
			sb.Append("this.Text = \"Compiled SVG - SVGViewPlus\";\n");
			sb.Append("this.ResumeLayout(false);\n");
			sb.Append("\n"); 
			sb.Append("System.Resources.ResourceManager rm = new System.Resources.ResourceManager(\"xml\", System.Reflection.Assembly.GetExecutingAssembly());\n");
			sb.Append("System.Security.Cryptography.DESCryptoServiceProvider des = new System.Security.Cryptography.DESCryptoServiceProvider();\n");
			sb.Append("byte[] bytesKey = System.Text.Encoding.UTF8.GetBytes(\"ENCRYPTION_KEY_PLACEHOLDER\");\n");
			sb.Append("des.Key = ResizeBytesArray(bytesKey, des.Key.Length);\n");
			sb.Append("des.IV = ResizeBytesArray(bytesKey, des.IV.Length);\n");
			sb.Append("byte[] bytesIn = System.Convert.FromBase64String(rm.GetString(\"XMLSRC\"));\n");
			sb.Append("System.IO.MemoryStream msIn = new System.IO.MemoryStream(bytesIn);\n");
			sb.Append("System.Security.Cryptography.ICryptoTransform desdecrypt = des.CreateDecryptor();\n");
			sb.Append("System.Security.Cryptography.CryptoStream cryptStreem = new System.Security.Cryptography.CryptoStream(msIn, desdecrypt, System.Security.Cryptography.CryptoStreamMode.Read);\n");
			sb.Append("System.IO.StreamReader srOut = new System.IO.StreamReader(cryptStreem,  System.Text.Encoding.UTF8);\n");
			sb.Append("svgViewControl1.srcXML = srOut.ReadToEnd();\n");
			sb.Append("srOut.Close(); cryptStreem.Close(); msIn.Close();\n");
			sb.Append("}\n");
			// The generated key sizing pads a short key with zeros. A longer key has its bytes
			// past newSize folded in by XOR. For example, a 10-byte key sized to 8 gives b[8],
			// b[9] and then six zeros.
			sb.Append("private byte[] ResizeBytesArray(byte[] bytes, int newSize){\n");
			sb.Append("byte[] newBytes = new byte[newSize];\n");
			sb.Append("if (bytes.Length < newSize)\n");
			sb.Append("for (int i = 0; i < bytes.Length; i++)\n");
			sb.Append("newBytes[i] = bytes[i];\n");
			sb.Append("\telse{int pos = 0;\n");
			sb.Append("for (int i = newSize; i < bytes.Length; i++){\n");
			sb.Append("newBytes[pos++] ^= bytes[i];\n");
			sb.Append("if (pos >= newBytes.Length)\n");
			sb.Append("pos = 0;\n");
			sb.Append("}}\n"); 
			sb.Append("return newBytes;\n");
			sb.Append("}\n");
			sb.Append("}}"); 
			strSource = sb.ToString();
			ICodeCompiler  icc = new CSharpCodeProvider().CreateCompiler();

			CompilerParameters cp  = new CompilerParameters();
			cp.GenerateExecutable = true;
			cp.MainClass = "SimpleWindow.XMLGraphicForm";
			cp.OutputAssembly = "temp.exe";
			// The /res switch embeds the resource file under the name "xml", which the generated
			// ResourceManager looks up.
			cp.CompilerOptions = "/target:winexe /res:xml.resources"; 
			cp.ReferencedAssemblies.Add("System.dll");
			cp.ReferencedAssemblies.Add("mscorlib.dll");
			cp.ReferencedAssemblies.Add("System.Drawing.dll");
			cp.ReferencedAssemblies.Add("System.Windows.Forms.dll");
			System.Reflection.Assembly currAssembly = System.Reflection.Assembly.GetExecutingAssembly();
			// The compiled form refers to the view control type, so this library's own assembly is
			// referenced.
			cp.ReferencedAssemblies.Add(currAssembly.Location);
			

			CompilerResults cr = icc.CompileAssemblyFromSource(cp,strSource);

			// The resource file is removed whether compilation succeeded or not.
			File.Delete("xml.resources");
			if (cr.Errors.Count > 0)
			{

				strSource = "";
				foreach (CompilerError ce in cr.Errors)
				{
					if (ce.IsWarning == true)
					{
						strSource += "Warning: ";
					}
					else
					{
						strSource += "Error: ";
					}
					// Each message reads as number, text and line. For example, "Error: CS0103..."
					// is followed by " Line - 12".
					strSource += ce.ErrorNumber + ce.ErrorText +  " Line - " + ce.Line + "\n";
				}
				MessageBox.Show(strSource, "Compile Error");
				return false;
			}

			//Save file with .exe extension
			File.Delete(exePath);
			File.Move(cr.CompiledAssembly.Location, exePath);
			// The library is copied under a fixed file name beside the program, so it can be found
			// at startup.
			string svgLibPath = Path.GetDirectoryName(exePath) + "\\SVGViewPlus.dll";
			File.Copy(currAssembly.Location, svgLibPath, true);
			// The library needs the assemblies it references beside it too, from the folder it was
			// loaded from rather than a shadow copy.
			string libDir = Path.GetDirectoryName(new Uri(currAssembly.CodeBase).LocalPath);
			foreach (AssemblyName reference in currAssembly.GetReferencedAssemblies())
				if (File.Exists(Path.Combine(libDir, reference.Name + ".dll")))
					File.Copy(Path.Combine(libDir, reference.Name + ".dll"), Path.Combine(Path.GetDirectoryName(exePath), reference.Name + ".dll"), true);
			MessageBox.Show(exePath + " has been created. \n\nIt links with the following components:\n" + svgLibPath, "Velvoto SVGViewPlus");
			return true;			
		}
		
	
		/// <summary>
		/// The three proxy settings are empty by default. An empty proxyUrl means no proxy, and an
		/// empty user name means no credentials. They are also passed to the cache download.
		/// </summary>
		private string _proxyPassword = "";

		public string proxyPassword
		{
			get
			{
				return _proxyPassword;
			}
			set
			{
				_proxyPassword = value; 
			}
		}
		 
		private string _proxyUrl = "";

		public string proxyUrl
		{
			get
			{
				return _proxyUrl;
			}
			set
			{
				_proxyUrl = value; 
			}
		}
		private string _proxyUserName = "";

		public string proxyUserName
		{
			get
			{
				return _proxyUserName;
			}
			set
			{
				_proxyUserName = value; 
			}
		}

		/// <summary>
		/// Raises DocumentChanged only when it has subscribers. A url without "://" is joined to
		/// the referrer's base path. The node must be an element, because the cast throws
		/// otherwise.
		/// </summary>
		internal void ChangeDocument(XmlNode node, string url)
		{
			if (this.DocumentChanged !=null)
			{
				if (url.IndexOf("://") == -1)
				{
					url = MiscWeb.BasePathFromString(referrer) + url;
				}
				this.DocumentChanged((XmlElement) node, url);
			}
		}
		

		#region IXmlDocument Members

		/// <summary>
		/// Forwarding to the XmlDocument events lets handlers added through the interface share one
		/// list with the constructor's handlers.
		/// </summary>
		event XmlNodeChangedEventHandler DOM.IXmlDocument.NodeChanged
		{
			add
			{
				this.NodeChanged += value;
			}
			remove
			{
				this.NodeChanged -= value;
			}
		}
		event XmlNodeChangedEventHandler DOM.IXmlDocument.NodeChanging
		{
			add
			{
				this.NodeChanging += value;
			}
			remove
			{
				this.NodeChanging -= value;
			}
		}

		event XmlNodeChangedEventHandler DOM.IXmlDocument.NodeInserted
		{
			add
			{
				this.NodeInserted += value;
			}
			remove
			{
				this.NodeInserted -= value;
			}
		}

		event XmlNodeChangedEventHandler DOM.IXmlDocument.NodeInserting
		{
			add
			{
				this.NodeInserting += value;
			}
			remove
			{
				this.NodeInserting -= value;
			}
		}
		event XmlNodeChangedEventHandler DOM.IXmlDocument.NodeRemoved
		{
			add
			{
				this.NodeRemoved += value;
			}
			remove
			{
				this.NodeRemoved -= value;
			}
		}
		event XmlNodeChangedEventHandler DOM.IXmlDocument.NodeRemoving
		{
			add
			{
				this.NodeRemoving += value;
			}
			remove
			{
				this.NodeRemoving -= value;
			}
		}
		 
		XmlAttribute DOM.IXmlDocument.CreateAttribute(string Name)
		{
			return this.CreateAttribute(Name);
		}
		

		XmlAttribute DOM.IXmlDocument.CreateAttribute(string qualifiedName, string namespaceURI)
		{
			return this.CreateAttribute(qualifiedName,namespaceURI);
		}

		XmlElement DOM.IXmlDocument.CreateElement(string Name)
		{
			return base.CreateElement(Name);
		}

		XmlElement DOM.IXmlDocument.CreateElement(string qualifiedName, string namespaceURI)
		{
			return base.CreateElement(qualifiedName,namespaceURI);
		}

		XmlElement DOM.IXmlDocument.DocumentElement
		{
			get
			{
				return this.DocumentElement;
			}
			
		}

		XmlImplementation DOM.IXmlDocument.Implementation
		{
			get
			{
				return this.Implementation;
			}
			
		}

		XmlNameTable DOM.IXmlDocument.NameTable
		{
			get
			{
				return this.NameTable;
			}
		}

		/// <summary>
		/// Both Load overloads force this to false, so a value set here before a load does not
		/// survive it.
		/// </summary>
		bool DOM.IXmlDocument.PreserveWhitespace
		{
			get
			{
				return this.PreserveWhitespace;
			}
			set
			{
				PreserveWhitespace=value;
			}
			
		}

		#endregion

		#region IXmlNode Members



		/// <summary>
		/// The XPath members run against the whole document with the XmlDocument behaviour.
		/// </summary>
		XmlNodeList DOM.IXmlNode.SelectNodes(string xpath)
		{
			return this.SelectNodes(xpath);
		}
		
		XmlNodeList DOM.IXmlNode.SelectNodes(string xpath, XmlNamespaceManager nsmgr)
		{
			return this.SelectNodes(xpath, nsmgr);
		}

		XmlNode DOM.IXmlNode.SelectSingleNode(string xpath)
		{
			return this.SelectSingleNode(xpath);
		}


		XmlNode DOM.IXmlNode.SelectSingleNode(string xpath, XmlNamespaceManager nsmgr)
		{
			return this.SelectSingleNode(xpath,nsmgr);
		}

		#endregion

	}

}
