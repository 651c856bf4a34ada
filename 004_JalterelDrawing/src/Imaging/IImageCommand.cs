/*
 * Contract for image operations: Run applies the change to an image and the Progress event reports
 * percent complete.
 */
using System;
using System.Drawing;

namespace Jalterel.Drawing.Imaging
{
	public delegate void ImageCommandProgressEventHandler (object sender, ImageCommandProgressEventArgs e);
	
	public interface IImageCommand
	{
		void Run (Image image);
		void OnProgress (ImageCommandProgressEventArgs e);
		event ImageCommandProgressEventHandler Progress;
	}
}
