using System;
using System.Xml;
using System.IO;
using System.Net;

namespace SVGDOM
{
    /// <summary>Exposes Soap web service data</summary>
	internal class CWebRequestElement : CDataService
    {
        #region Attribute

        private ISvgAnimatedString _url;
		//keep the string for resolving
		private string webrequestString;

        #endregion

        /// <summary>
        ///A constructor to allow creation of a CSVGWebRequestElement object from elsewhere.
        /// </summary>
        public CWebRequestElement(string prefix, string localName, string namespaceURI, XmlDocument doc)
            :
            base(prefix, localName, namespaceURI, doc)
        {
            _url = new CSVGAnimatedString();
        }


        /// <summary>
        /// 如果节点的参数名称和值匹配，重置本类的相关
        /// </summary>
        /// <returns>
        /// A result enumeration indicates success or failure.
        /// </returns>
        internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
        {
            try
            {
                if (attrName == "url")
                {
                    XmlAttribute xmlUrl = this.GetAttributeNode("url");
                    this.url.baseVal = xmlUrl.Value;
                }
                else
                {
                    return base.LoadSVGElementFromXMLNode(attrName, attrValue);
                }
            }
            catch (Exception ex)
            {
                this.LastException = ex;
                return SVGResult.Exception;
            }
            return SVGResult.OK;
        }
        
        /// <summary>
        /// 子类重写父类，把子类的animVal重置为baseValv
        /// </summary>
        internal override void Reset()
        {
            base.Reset();
            this._url.animVal = _url.baseVal;

            XmlNode envElem =  this.ChildNodes[0].ChildNodes[0];
            XmlNode bodyElem = envElem.ChildNodes[0];

			foreach (XmlNode n in bodyElem.ChildNodes[0].ChildNodes)
            {
                string nStr = n.InnerText;
                int iCurly = nStr.IndexOf('.');

                nStr = nStr.Replace("{", ""); nStr = nStr.Replace("}", "");
                if (iCurly != -1)
                {
                    string elementID = nStr.Remove(iCurly - 1, nStr.Length - iCurly + 1);
                    XmlElement xMatch = this.OwnerDocument.GetElementById(elementID);
                    this._datasourceNodes.Add(xMatch);
                }
            }
			webrequestString  = this.InnerXml;
        }

		/// <summary>
		/// Fetch current values
		/// </summary>
		/// <returns></returns>
		public override string Resolve()
		{
                _lastUpdate = Environment.TickCount - _lastUpdateTickCount;
                if (_lastUpdate < _rate)
                {
                    //too soon to refresh the data...
                    return null;
                }

                _lastUpdateTickCount = Environment.TickCount; // ignoring wrap-around for now
			string strTempReq = webrequestString;
			//set the variables
			XmlNode envElem =  this.ChildNodes[0].ChildNodes[0];
			XmlNode bodyElem = envElem.ChildNodes[0];   
			XmlNode reqElem = bodyElem.ChildNodes[0];  //Body's single child

			int iControlPoint = 0;
			//inhertitance clause (useful for forms)
			foreach(XmlNode n in reqElem.ChildNodes)
			{
				string nStr = n.InnerText;
				if(nStr[0]=='{')
				{
					string elemAttr = "";

					int iPeriod = nStr.IndexOf('.');
					if(iPeriod!=-1)
					{
						elemAttr = nStr.Remove(0, iPeriod+1).Replace("}","").Replace("{","");
					}
					string repl = ResolveValue((XmlElement)_datasourceNodes[iControlPoint],elemAttr);
					strTempReq = strTempReq.Replace(nStr,repl);
					++iControlPoint;
				}
			}
                string strNS = reqElem.NamespaceURI;
                string strMethod = reqElem.Name;
                string strSoapAction = strNS + "/" + strMethod;
			string strResponse = SendSoapEnvelope(strTempReq, strSoapAction);
			string strResult = "<" + strMethod + "Result>";
			int iResultS = strResponse.IndexOf(strResult) + strResult.Length;

			strResult = strResult.Replace("<","</");
			int iResultE = strResponse.IndexOf(strResult);
			if(iResultE == -1)
				return "";
			else
				return strResponse.Substring(iResultS, iResultE-iResultS);
		}


		/// <summary>
		/// Sends a soap message to the web service at this element's url with a given soap action.
		/// </summary>
		/// <param name="sSoapEnv">The SOAP envelope to send as the message.</param>
		/// <param name="sSoapAction">The HTTP SOAP action to use.</param>
		/// <returns>The results of the call. An empty string when no url is set.</returns>
		private string SendSoapEnvelope(string sSoapEnv, string sSoapAction)
		{
			if(this._url.animVal.Length == 0)
				return "";

			string strResults;
			CSVGDocument doc = this.OwnerDocument as CSVGDocument;
			WebRequest sReq = System.Net.WebRequest.Create(this._url.animVal);

            if(doc.proxyUrl.Length > 0)
            {
                WebProxy wp = new WebProxy();
                wp.Address = new Uri(doc.proxyUrl);
                if(doc.proxyUserName.Length > 0)
                    wp.Credentials = new NetworkCredential(doc.proxyUserName,doc.proxyPassword);
                sReq.Proxy = wp;
            }

			HttpWebRequest httpReq = (HttpWebRequest)sReq;
			httpReq.Method = "POST";
			httpReq.ContentType = "text/xml";
			httpReq.Headers.Add("SOAPAction: " + sSoapAction);

			WebResponse wRes = null;

			try     
			{
				StreamWriter sw = new StreamWriter(httpReq.GetRequestStream());
				sw.Write(sSoapEnv);
				sw.Close();
			
				wRes = httpReq.GetResponse();
				strResults = new StreamReader(wRes.GetResponseStream()).ReadToEnd();
				wRes.Close();
			}
			catch (Exception ex)
			{
				strResults = "Web Request returned error: " + ex.Message;
			}

			sReq = null;
			return strResults;
		}

        
        #region Properties

        public ISvgAnimatedString url
        {
            get
            {
                return this._url;
            }
        }

        #endregion

    }//CSVGWebRequestElement class

    public class Event
    {
        public object target;

        public Event()
        {
        }

    }
}
