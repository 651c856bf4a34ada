using System;
using System.Collections;
using System.Xml;


namespace SVGDOM
{
    using DOM;
    using SVGDOM;
    using SVGDOM.Internal;

    internal class CDataService : CSVGElement, DataService
    {
        protected ArrayList _datasourceNodes;
        protected int _lastUpdate;
        protected int _lastUpdateTickCount;
        protected float _rate;

        public CDataService(string prefix, string localName, string namespaceURI, XmlDocument doc)
            : base(prefix, localName, namespaceURI, doc)
        {
            this._datasourceNodes = new ArrayList();
            this._lastUpdateTickCount = Environment.TickCount;
        }

        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                if ((attrName != null) && (attrName == "rate"))
                {
                    this._rate = CSVGParse.ExtractTimeValues(attrValue) * 1000f;
                }
                else
                {
                    return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                }
                return SVGResult.OK;
            }
            catch (Exception exception)
            {
                this.LastException = exception;
                return SVGResult.Exception;
            }
        }

        public virtual string Resolve()
        {
            return "";
        }

        protected string ResolveValue(XmlElement elem, string attribute)
        {
            string retVal = "";
            CSVGElement element = elem as CSVGElement;
            if (element != null)
            {
                element.GetRuntimeProperty(attribute, ref retVal);
                return retVal;
            }
            return elem.GetAttribute(attribute);
        }

        public int lastUpdate
        {
            get
            {
                return this._lastUpdate;
            }
        }

        public float rate
        {
            get
            {
                return this._rate;
            }
        }
    }

}

namespace SVGDOM
{
    using DOM;
    using SVGDOM;
    using SVGDOM.Internal;
    using System;
    using System.IO;
    using System.Reflection;
    using System.Xml;

    internal  class CAssemblyCall : CDataService
    {
        private ISvgAnimatedString _method;
        private ISvgAnimatedString _type;
        private ISvgAnimatedString _url ;
        private Assembly _assembly;

        public CAssemblyCall(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix, localName, namespaceURI, doc)
        {
            this._url = new CSVGAnimatedString();
            this._method = new CSVGAnimatedString();
            this._type = new CSVGAnimatedString();
        }

        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            SVGResult result;
            try
            {
                if (attrName != null)
                {
                    if (!(attrName == "url"))
                    {
                        if (!(attrName == "method"))
                        {
                            if (attrName == "type")
                            {
                                this.type.baseVal = attrValue;
                                return SVGResult.OK;
                            }
                        }
                        else
                        {
                            this.method.baseVal = attrValue;
                            return SVGResult.OK;
                        }
                    }
                    else
                    {
                        this.url.baseVal = attrValue;
                        return SVGResult.OK;
                    }
                }
                result = base.LoadSVGElementFromXMLNode(attrName, attrValue);
            }
            catch (Exception exception)
            {
                this.LastException = exception;
                result = SVGResult.Exception;
            }
            return result;
        }

        internal override void Reset()
        {
            base.Reset();
            this._url.animVal = this._url.baseVal;
            this._method.animVal = this._method.baseVal;
            this._type.animVal = this._type.baseVal;
            bool isCached = false;
            CSVGDocument cdoc = this.OwnerDocument as CSVGDocument;
            if (!File.Exists(this.url.animVal))
            {
                if (this.url.animVal.IndexOf("http") == -1)
                {
                    string basename = MiscWeb.BasePathFromString(cdoc.referrer);
                    this.url.animVal = basename + this.url.animVal;
                    isCached = File.Exists(this.url.animVal);
                }
            }
            else
            {
                isCached = true;
            }
            if (((CSVGDocument) this.OwnerDocument).SecurityLevel == SecurityLevel.Unlimited)
            {
                if (!isCached)
                {
                    this.url.animVal = MiscWeb.CacheURL(this.url.animVal, cdoc.proxyUrl, cdoc.proxyUserName, cdoc.proxyPassword);
                }
                this._assembly = Assembly.LoadFrom(this.url.animVal);
            }
        }

        public override string Resolve()
        {
            if (((CSVGDocument) this.OwnerDocument).SecurityLevel != SecurityLevel.Unlimited)
            {
                return "";
            }
            this._lastUpdate = Environment.TickCount - this._lastUpdateTickCount;
            if (this._lastUpdate < this._rate)
            {
                return null;
            }
            this._lastUpdateTickCount = Environment.TickCount;
            string retval = "";
            try
            {
                XmlNodeList parameterNodes = this.GetElementsByTagName("ac:parameter");
                object[] parameters = new object[parameterNodes.Count];
                for (int i = 0; i < parameterNodes.Count; i++)
                {
                    parameters[i] = parameterNodes.Item(i).InnerText;
                }
                Type type = this._assembly.GetType(this.type.animVal);
                type.ToString();
                MethodInfo meth = type.GetMethod(this.method.animVal);
                retval = Convert.ToString(meth.Invoke(0, parameters));
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
            return retval;
        }

        public ISvgAnimatedString method
        {
            get
            {
                return this._method;
            }
        }

        public ISvgAnimatedString type
        {
            get
            {
                return this._type;
            }
        }

        public ISvgAnimatedString url
        {
            get
            {
                return this._url;
            }
        }
    }
}
