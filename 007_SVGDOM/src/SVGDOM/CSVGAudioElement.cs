/*
 * Plays the sound that an SVG audio element's href points to. Loading attributes stores the href
 * as its base value. Reset copies it to the animated value and, when it is non-empty, LoadAudio
 * resolves it to a local file and starts playback. A later attribute change writes the animated
 * value directly and reloads. Playback stops on Dispose and when the owner document raises
 * DocumentChanging, which also aborts the playback thread. The static Sound field is shared by all
 * instances and holds the most recently started sound.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using SVGDOM;
using SVGDOM.Extended;
using Multimedia;

namespace SVGDOM
{
	internal class CSVGAudioElement :CSVGVisibleShape, IDisposable
	{
		private CSVGAnimatedString			_href				= null;

		// To be able to play Mp3 sounds
		private Thread PlaySoundThread = null;
		internal static SoundFile Sound = null;

		#region CTOR/DTOR
		public CSVGAudioElement(string prefix, string localName, string namespaceURI, XmlDocument doc):base(prefix, localName, namespaceURI, doc)
		{
			_href						= new CSVGAnimatedString();
		}

		public override void Dispose()
		{
			StopSound();
		}
		#endregion

		private void DocumentChanging()
		{
			StopSound();

			if(PlaySoundThread != null)
			{
				PlaySoundThread.Abort();
				PlaySoundThread = null;
			}
		}

		private void LoadAudio()
		{
			// An empty href returns at once, so nothing plays and no DocumentChanging handler is
			// added.
			if(_href.animVal.Length > 0)
			{
                bool ToCache = false;
				CSVGDocument	doc = OwnerDocument as CSVGDocument;
                
                string      BasePath;

                // A path that is not found as given is tried again with the base path that
                // MiscWeb.BasePathFromString derives from the document's referrer. It is
                // downloaded if it starts with "http" or is still not found.
                if (System.IO.File.Exists(_href.animVal) == false)
                {
                    // if string start with http getting it from web
                    if (_href.animVal.IndexOf("http") == 0)
                        ToCache = true;
                    else
                    {
                        BasePath = MiscWeb.BasePathFromString(doc.referrer);
                        // The resolved path replaces the animated value, and stays there until
                        // Reset copies baseVal back.
                        _href.animVal = BasePath + _href.animVal;

                        if (System.IO.File.Exists(_href.animVal) == false)
                            ToCache = true;
                    }
                }

                // The cached file's path becomes the href, and the existence check below decides
                // whether anything plays.
                if (ToCache)
                    _href.animVal = MiscWeb.CacheURL(_href.animVal, doc.proxyUrl, doc.proxyUserName, doc.proxyPassword);

                if(System.IO.File.Exists(_href.animVal))
                {
                    // The match is a case-insensitive substring test, so "song.mid" and
                    // "SONG.MIDI" both play on the calling thread. Other files play on a new
                    // thread through StartPlayThread, which reads the same animated value.
                    if(_href.animVal.ToUpper().IndexOf(".MID") != -1)
                    {
                        Sound = new SoundFile(_href.animVal);

                        Sound.Play();
                    }
                    else
                    {
                        PlaySoundThread = new Thread(new ThreadStart(this.StartPlayThread));

                        PlaySoundThread.Start();
                    }
                }
				// The handler is attached whether or not a file was found.
				IDocumentEvents		docEvents = this.OwnerDocument as IDocumentEvents;
				docEvents.DocumentChanging+=new DocumentChangingEventHandler(DocumentChanging);
			}
		}

		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
                switch (attrName)
                {
                    case "href":
                    case "xlink:href":
                        _href.baseVal				= attrValue;
                        return SVGResult.OK;
                }

				return base.LoadSVGElementFromXMLNode(attrName, attrValue);
			}
			catch(Exception ex)
			{
				LastException				= ex;
				return SVGResult.Exception;
			}
		}

		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange(attributeName, attributeValue);

			switch(attributeName)
			{
				case "xlink:href":
                case "href":
					// Only the animated value changes here, so Reset can still restore the loaded
					// href.
					_href.animVal			= attributeValue;
                    LoadAudio();
					break;
			}
			return true;
		}

		internal override void Reset()
		{
			base.Reset();
			// Reset all the child nodes
			foreach(System.Xml.XmlNode node in ChildNodes)
			{
				CSVGElement	element			= node as CSVGElement;
				if(element != null)
					element.Reset();
			}
			// Copying baseVal back discards any path resolved or cached by an earlier LoadAudio.
			_href.animVal					= _href.baseVal;
			if(_href.animVal.Length > 0)
				LoadAudio();
		}

		// Call this to start playing audio in a seperate thread
		protected void StartPlayThread()
		{
			// Overwriting the static field means StopSound reaches only the latest sound started
			// by any instance.
			Sound = new SoundFile(_href.animVal);
            Sound.Play();
		}

		private void StopSound()
		{
			if(Sound != null)
			{
				// Errors from Stop are swallowed so that Dispose and the DocumentChanging handler
				// always complete.
				try
				{
					Sound.Stop();
				}
				catch(Exception ex)
				{
					ex = null;
				}
			}
		}

		public ISvgAnimatedString href
		{
			get{return _href;}
		}
	}
}
