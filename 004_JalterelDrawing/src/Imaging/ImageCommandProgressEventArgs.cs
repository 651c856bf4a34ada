/*
 * Progress data for image commands: a fixed percentage, plus a Cancel flag that handlers may set.
 */
using System;

namespace Jalterel.Drawing.Imaging
{
	public class ImageCommandProgressEventArgs : EventArgs
	{
		private bool _cancel;
		private int _percent;
		
		public bool Cancel {
			get {
				return _cancel;
			}
			set {
				_cancel = value;
			}
		}
		public int Percent {
			get {
				return _percent;
			}
		}
		/// <summary>
		/// Cancel always starts false; only handlers can set it to true.
		/// </summary>
		public ImageCommandProgressEventArgs (int percent)
		{
			_percent = percent;
			_cancel = false;
		}
	}
}
