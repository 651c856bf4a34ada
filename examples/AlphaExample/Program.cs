/*
 * Builds one IImageCommand from the arguments (a fixed alpha value or a gradient), runs it on a
 * Bitmap copy of the input image and saves that copy as PNG; too few arguments give exit code 2.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using Jalterel.Drawing.Imaging;
using Jalterel.Drawing.Imaging.Effects;

namespace AlphaExample
{
	/// <summary>
	/// Does the host's part: reads an image, runs one alpha command on it, writes a PNG.
	/// </summary>
	static class Program
	{
		static int Main (string[] args)
		{
			if (args.Length < 4) {
				Console.Error.WriteLine ("usage: AlphaExample in-image out.png value <0-255> [Replace|UseMostOpaque|UseMostTransparent|Add|Subtract|LogicalAnd|LogicalOR|LogicalXOR|UseOriginal]");
				Console.Error.WriteLine ("       AlphaExample in-image out.png gradient <Linear|Radial|Ellipse|Rectangle> x,y x,y [x,y]");
				return 2;
			}
			IImageCommand command;
			// Any third argument other than value is taken as a gradient request.
			if (args [2] == "value") {
				// The merge type is parsed ignoring case and is Replace when no fifth argument is
				// given.
				AlphaMergeType mergeType = args.Length > 4 ? (AlphaMergeType) Enum.Parse (typeof (AlphaMergeType), args [4], true) : AlphaMergeType.Replace;
				command = new SetAlphaValueCommand (byte.Parse (args [3]), mergeType);
			}
			else {
				AlphaGradientType type = (AlphaGradientType) Enum.Parse (typeof (AlphaGradientType), args [3], true);
				// Every argument after the fourth is read as one x,y point.
				Point[] points = new Point[args.Length - 4];
				for (int i = 0; i < points.Length; i++) {
					string[] xy = args [i + 4].Split (',');
					points [i] = new Point (int.Parse (xy [0]), int.Parse (xy [1]));
				}
				command = new SetAlphaGradientCommand (type, points);
			}
			using (Image source = Image.FromFile (args [0]))
			using (Bitmap image = new Bitmap (source)) {
				command.Run (image);
				image.Save (args [1], ImageFormat.Png);
			}
			Console.WriteLine ("wrote " + args [1]);
			return 0;
		}
	}
}
