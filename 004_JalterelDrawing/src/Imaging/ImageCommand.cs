using System;
using System.Drawing;

namespace Jalterel.Drawing.Imaging
{
	/// <summary>
	/// Base of the image commands: Run works on the image in place, OnProgress raises Progress.
	/// </summary>
	public abstract class ImageCommand : IImageCommand
	{
		public event ImageCommandProgressEventHandler Progress;
		
		public abstract void Run (Image image);
		
		public virtual void OnProgress (ImageCommandProgressEventArgs e)
		{
			if (Progress != null) {
				Progress (this, e);
			}
		}
	}
}
