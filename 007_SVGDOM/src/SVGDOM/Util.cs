/*
 * Helpers for the SVG DOM: turning SVG colour values into GDI+ colours, float mouse event data,
 * string tools for url(#id) references and separated lists, DES string encryption, vector-angle
 * maths, caching remote files in the temp directory, and a holder that swaps in a new SVG
 * document. Most classes are independent static utilities. SVG is the exception: it keeps one
 * current document and disposes the previous one on each create call. ColorFromString hands
 * keyword lookups to ColorFromName. EncryptString and DecryptString share ResizeBytesArray, so one
 * key string gives the same DES key and IV in both directions.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using System.Windows.Forms;
using System.IO;
using System.Collections.Specialized;
using System.Security.Cryptography;
using System.Text;
using System.Net;

namespace SVGDOM {
	#region Class MiscGraphics
	internal class MiscGraphics {
		static internal string currentColor = "";

		internal MiscGraphics() {
		}
		/// <summary>
		/// Maps a lowercase SVG colour keyword to its RGB value with full alpha. Matching is exact
		/// and case-sensitive, so callers must lowercase first, as ColorFromString does. Spelling
		/// variants such as gray/grey and darkslategray/darkslategrey map to the same value. Any
		/// unmatched name, including the empty string, falls through to Color.Transparent.
		/// </summary>
		internal static Color ColorFromName(string colorName) {
            switch (colorName) {
                case "red":
                   return(Color.FromArgb(255, 0, 0));
	            case "green":
	               return(Color.FromArgb(0, 128, 0));
	            case "black":
	               return(Color.FromArgb(0, 0, 0));
	            case "yellow":
	               return(Color.FromArgb(255, 255, 0));
	            case "blue":
	               return(Color.FromArgb(0, 0, 255));
	            case "white":
	               return(Color.FromArgb(255, 255, 255));
	            case "brown":
	               return(Color.FromArgb(165, 42, 42));
	            case "gold":
	               return(Color.FromArgb(255, 215, 0));
	            case "gray":
	               return(Color.FromArgb(128, 128, 128));
	            case "grey":
	               return(Color.FromArgb(128, 128, 128));
	            case "orange":
	               return(Color.FromArgb(255, 165, 0));
	            case "aliceblue":
	               return(Color.FromArgb(240, 248, 255));
	            case "antiquewhite":
	               return(Color.FromArgb(250, 235, 215));
	            case "aqua":
	               return(Color.FromArgb(0, 255, 255));
	            case "aquamarine":
	               return(Color.FromArgb(127, 255, 212));
	            case "azure":
	               return(Color.FromArgb(240, 255, 255));
	            case "beige":
	               return(Color.FromArgb(245, 245, 220));
	            case "bisque":
	               return(Color.FromArgb(255, 228, 196));
	            case "blanchedalmond":
	               return(Color.FromArgb(255, 235, 205));
	            case "blueviolet":
	               return(Color.FromArgb(138, 43, 226));
	            case "burlywood":
	               return(Color.FromArgb(222, 184, 135));
	            case "cadetblue":
	               return(Color.FromArgb(95, 158, 160));
	            case "chartreuse":
	               return(Color.FromArgb(127, 255, 0));
	            case "chocolate":
	               return(Color.FromArgb(210, 105, 30));
	            case "coral":
	               return(Color.FromArgb(255, 127, 80));
	            case "cornflowerblue":
	               return(Color.FromArgb(100, 149, 237));
	            case "cornsilk":
	               return(Color.FromArgb(255, 248, 220));
	            case "crimson":
	               return(Color.FromArgb(220, 20, 60));
	            case "cyan":
	               return(Color.FromArgb(0, 255, 255));
	            case "darkblue":
	               return(Color.FromArgb(0, 0, 139));
	            case "darkcyan":
	               return(Color.FromArgb(0, 139, 139));
	            case "darkgoldenrod":
	               return(Color.FromArgb(184, 134, 11));
	            case "darkgray":
	               return(Color.FromArgb(169, 169, 169));
	            case "darkgreen":
	               return(Color.FromArgb(0, 100, 0));
	            case "darkgrey":
	               return(Color.FromArgb(169, 169, 169));
	            case "darkkhaki":
	               return(Color.FromArgb(189, 183, 107));
	            case "darkmagenta":
	               return(Color.FromArgb(139, 0, 139));
	            case "darkolivegreen":
	               return(Color.FromArgb(85, 107, 47));
	            case "darkorange":
	               return(Color.FromArgb(255, 140, 0));
	            case "darkorchid":
	               return(Color.FromArgb(153, 50, 204));
	            case "darkred":
	               return(Color.FromArgb(139, 0, 0));
	            case "darksalmon":
	               return(Color.FromArgb(233, 150, 122));
	            case "darkseagreen":
	               return(Color.FromArgb(143, 188, 143));
	            case "darkslateblue":
	               return(Color.FromArgb(72, 61, 139));
	            case "darkslategray":
	               return(Color.FromArgb(47, 79, 79));
	            case "darkslategrey":
	               return(Color.FromArgb(47, 79, 79));
	            case "darkturquoise":
	               return(Color.FromArgb(0, 206, 209));
	            case "darkviolet":
	               return(Color.FromArgb(148, 0, 211));
	            case "deeppink":
	               return(Color.FromArgb(255, 20, 147));
	            case "deepskyblue":
	               return(Color.FromArgb(0, 191, 255));
	            case "dimgray":
	               return(Color.FromArgb(105, 105, 105));
	            case "dimgrey":
	               return(Color.FromArgb(105, 105, 105));
	            case "dodgerblue":
	               return(Color.FromArgb(30, 144, 255));
	            case "firebrick":
	               return(Color.FromArgb(178, 34, 34));
	            case "floralwhite":
	               return(Color.FromArgb(255, 250, 240));
	            case "forestgreen":
	               return(Color.FromArgb(34, 139, 34));
	            case "fuchsia":
	               return(Color.FromArgb(255, 0, 255));
	            case "gainsboro":
	               return(Color.FromArgb(220, 220, 220));
	            case "ghostwhite":
	               return(Color.FromArgb(248, 248, 255));
	            case "goldenrod":
	               return(Color.FromArgb(218, 165, 32));
	            case "greenyellow":
	               return(Color.FromArgb(173, 255, 47));
	            case "honeydew":
	               return(Color.FromArgb(240, 255, 240));
	            case "hotpink":
	               return(Color.FromArgb(255, 105, 180));
	            case "indianred":
	               return(Color.FromArgb(205, 92, 92));
	            case "indigo":
	               return(Color.FromArgb(75, 0, 130));
	            case "ivory":
	               return(Color.FromArgb(255, 255, 240));
	            case "khaki":
	               return(Color.FromArgb(240, 230, 140));
	            case "lavender":
	               return(Color.FromArgb(230, 230, 250));
	            case "lavenderblush":
	               return(Color.FromArgb(255, 240, 245));
	            case "lawngreen":
	               return(Color.FromArgb(124, 252, 0));
	            case "lemonchiffon":
	               return(Color.FromArgb(255, 250, 205));
	            case "lightblue":
	               return(Color.FromArgb(173, 216, 230));
	            case "lightcoral":
	               return(Color.FromArgb(240, 128, 128));
	            case "lightcyan":
	               return(Color.FromArgb(224, 255, 255));
	            case "lightgoldenrodyellow":
	               return(Color.FromArgb(250, 250, 210));
	            case "lightgray":
	               return(Color.FromArgb(211, 211, 211));
	            case "lightgreen":
	               return(Color.FromArgb(144, 238, 144));
	            case "lightgrey":
	               return(Color.FromArgb(211, 211, 211));
	            case "lightpink":
	               return(Color.FromArgb(255, 182, 193));
	            case "lightsalmon":
	               return(Color.FromArgb(255, 160, 122));
	            case "lightseagreen":
	               return(Color.FromArgb(32, 178, 170));
	            case "lightskyblue":
	               return(Color.FromArgb(135, 206, 250));
	            case "lightslategray":
	               return(Color.FromArgb(119, 136, 153));
	            case "lightslategrey":
	               return(Color.FromArgb(119, 136, 153));
	            case "lightsteelblue":
	               return(Color.FromArgb(176, 196, 222));
	            case "lightyellow":
	               return(Color.FromArgb(255, 255, 224));
	            case "lime":
	               return(Color.FromArgb(0, 255, 0));
	            case "limegreen":
	               return(Color.FromArgb(50, 205, 50));
	            case "linen":
	               return(Color.FromArgb(250, 240, 230));
	            case "magenta":
	               return(Color.FromArgb(255, 0, 255));
	            case "maroon":
	               return(Color.FromArgb(128, 0, 0));
	            case "mediumaquamarine":
	               return(Color.FromArgb(102, 205, 170));
	            case "mediumblue":
	               return(Color.FromArgb(0, 0, 205));
	            case "mediumorchid":
	               return(Color.FromArgb(186, 85, 211));
	            case "mediumpurple":
	               return(Color.FromArgb(147, 112, 219));
	            case "mediumseagreen":
	               return(Color.FromArgb(60, 179, 113));
	            case "mediumslateblue":
	               return(Color.FromArgb(123, 104, 238));
	            case "mediumspringgreen":
	               return(Color.FromArgb(0, 250, 154));
	            case "mediumturquoise":
	               return(Color.FromArgb(72, 209, 204));
	            case "mediumvioletred":
	               return(Color.FromArgb(199, 21, 133));
	            case "midnightblue":
	               return(Color.FromArgb(25, 25, 112));
	            case "mintcream":
	               return(Color.FromArgb(245, 255, 250));
	            case "mistyrose":
	               return(Color.FromArgb(255, 228, 225));
	            case "moccasin":
	               return(Color.FromArgb(255, 228, 181));
	            case "navajowhite":
	               return(Color.FromArgb(255, 222, 173));
	            case "navy":
	               return(Color.FromArgb(0, 0, 128));
	            case "oldlace":
	               return(Color.FromArgb(253, 245, 230));
	            case "olive":
	               return(Color.FromArgb(128, 128, 0));
	            case "olivedrab":
	               return(Color.FromArgb(107, 142, 35));
	            case "orangered":
	               return(Color.FromArgb(255, 69, 0));
	            case "orchid":
	               return(Color.FromArgb(218, 112, 214));
	            case "palegoldenrod":
	               return(Color.FromArgb(238, 232, 170));
	            case "palegreen":
	               return(Color.FromArgb(152, 251, 152));
	            case "paleturquoise":
	               return(Color.FromArgb(175, 238, 238));
	            case "palevioletred":
	               return(Color.FromArgb(219, 112, 147));
	            case "papayawhip":
	               return(Color.FromArgb(255, 239, 213));
	            case "peachpuff":
	               return(Color.FromArgb(255, 218, 185));
	            case "peru":
	               return(Color.FromArgb(205, 133, 63));
	            case "pink":
	               return(Color.FromArgb(255, 192, 203));
	            case "plum":
	               return(Color.FromArgb(221, 160, 221));
	            case "powderblue":
	               return(Color.FromArgb(176, 224, 230));
	            case "purple":
	               return(Color.FromArgb(128, 0, 128));
	            case "rosybrown":
	               return(Color.FromArgb(188, 143, 143));
	            case "royalblue":
	               return(Color.FromArgb(65, 105, 225));
	            case "saddlebrown":
	               return(Color.FromArgb(139, 69, 19));
	            case "salmon":
	               return(Color.FromArgb(250, 128, 114));
	            case "sandybrown":
	               return(Color.FromArgb(244, 164, 96));
	            case "seagreen":
	               return(Color.FromArgb(46, 139, 87));
	            case "seashell":
	               return(Color.FromArgb(255, 245, 238));
	            case "sienna":
	               return(Color.FromArgb(160, 82, 45));
	            case "silver":
	               return(Color.FromArgb(192, 192, 192));
	            case "skyblue":
	               return(Color.FromArgb(135, 206, 235));
	            case "slateblue":
	               return(Color.FromArgb(106, 90, 205));
	            case "slategray":
	               return(Color.FromArgb(112, 128, 144));
	            case "slategrey":
	               return(Color.FromArgb(112, 128, 144));
	            case "snow":
	               return(Color.FromArgb(255, 250, 250));
	            case "springgreen":
	               return(Color.FromArgb(0, 255, 127));
	            case "steelblue":
	               return(Color.FromArgb(70, 130, 180));
	            case "tan":
	               return(Color.FromArgb(210, 180, 140));
	            case "teal":
	               return(Color.FromArgb(0, 128, 128));
	            case "thistle":
	               return(Color.FromArgb(216, 191, 216));
	            case "tomato":
	               return(Color.FromArgb(255, 99, 71));
	            case "turquoise":
	               return(Color.FromArgb(64, 224, 208));
	            case "violet":
	               return(Color.FromArgb(238, 130, 238));
	            case "wheat":
	               return(Color.FromArgb(245, 222, 179));
	            case "whitesmoke":
	               return(Color.FromArgb(245, 245, 245));
	            case "yellowgreen":
	               return(Color.FromArgb(154, 205, 50));
                // Color.Transparent has RGB (255, 255, 255) with alpha 0. ColorFromString keeps
                // only the RGB and replaces the alpha, so an unknown name at opacity 1 comes out
                // as opaque white.
                default:
                  return(Color.Transparent);
            }
		}
		/// <summary>
		/// Parses an SVG paint value (rgb(...), #rgb, #rrggbb or a keyword) into a Color whose
		/// alpha is opacity scaled to 0..255, so opacity is expected in 0..1. The input is
		/// upper-cased and trimmed first, which makes keywords and hex digits case-insensitive.
		/// </summary>
		internal static Color ColorFromString(string colorValue, float opacity) {
            float[] colorValues;
            byte red, green, blue;
            Color tempColor;
            int i;
            char colorStringChar;

            colorValue = colorValue.ToUpper();
            colorValue = colorValue.Trim();
            // 'inherit' maps to Color.Empty, which differs from every colour the other branches
            // return.
            if (colorValue == "INHERIT")
               return(Color.Empty);
            // 'none' and an empty or whitespace-only value both give Color.Transparent with alpha
            // 0.
            if (colorValue=="NONE" || colorValue.Length==0)
               return(Color.Transparent);

            // Functional form, e.g. 'rgb(255, 20%, 0)'. After 'RGB(' and ')' are removed, the rest
            // is split on commas. A component containing '%' is scaled by 2.55, so 20% becomes 51
            // and 100% becomes 255.
            if ((colorValue[0]=='R') && (colorValue[1]=='G') && (colorValue[2]=='B')) {
                  colorValue = colorValue.Replace("RGB(", "");
                  colorValue = colorValue.Replace(")", "");
                  colorValue.Trim();
                  // Convert.ToSingle accepts surrounding spaces, so ' 0' parses as 0. colorValues
                  // has exactly three slots, so a fourth comma-separated component raises
                  // IndexOutOfRangeException.
                  string[] colorValuesStrings = colorValue.Split(new char[]{','});
                  colorValues = new float[3];
                  i=0;
                  foreach(string stringValue in colorValuesStrings) {
                     if (stringValue.IndexOf('%')!=-1)
                        colorValues[i] = Convert.ToSingle(colorValuesStrings[i].Replace("%", ""), System.Globalization.CultureInfo.InvariantCulture)*2.55F;
                     else
                        colorValues[i] = Convert.ToSingle(colorValuesStrings[i], System.Globalization.CultureInfo.InvariantCulture);
                     i++;
                  }
                  // Alpha is truncated here: opacity 0.5 gives (int)127.5 = 127.
                  return(Color.FromArgb((int)(opacity*255), Convert.ToInt32(colorValues[0]), Convert.ToInt32(colorValues[1]), Convert.ToInt32(colorValues[2])));
            } else
            if (colorValue[0]=='#') {
               // Three-digit shorthand. Each hex digit is multiplied by 17, which repeats it, so
               // '#F80' becomes (255, 136, 0).
               if (colorValue.Length==4) {
                  colorStringChar = colorValue[1];
                  red = Convert.ToByte(Convert.ToByte(colorStringChar.ToString(), 16)*17);
                  colorStringChar = colorValue[2];
                  green = Convert.ToByte(Convert.ToByte(colorStringChar.ToString(), 16)*17);
                  colorStringChar = colorValue[3];
                  blue = Convert.ToByte(Convert.ToByte(colorStringChar.ToString(), 16)*17);
               } else {
                  // The six-digit form reads fixed two-character slices after '#', so '#FFA500'
                  // gives (255, 165, 0). Characters after position 6 are ignored.
                  red = Convert.ToByte(colorValue.Substring(1, 2), 16);
                  green = Convert.ToByte(colorValue.Substring(3, 2), 16);
                  blue = Convert.ToByte(colorValue.Substring(5, 2), 16);
               }
               // In this branch alpha goes through Convert.ToByte. That rounds rather than
               // truncates, and it throws OverflowException when opacity*255 falls outside 0..255.
               return(Color.FromArgb(Convert.ToByte(opacity*255), red, green, blue));
            } else {
               // Anything else is treated as a keyword. It is lowercased again to match
               // ColorFromName's cases, and only the RGB of the result is kept, with the requested
               // alpha.
               tempColor = ColorFromName(colorValue.ToLower());
               return(Color.FromArgb((int)(opacity*255), tempColor.R, tempColor.G, tempColor.B));
            }
		}
      /// <summary>
      /// Formats only the RGB channels as lowercase '#rrggbb' and drops alpha. For example, (255,
      /// 165, 0) gives '#ffa500', which ColorFromString parses back to the same RGB.
      /// </summary>
      internal static string MakeColorRGB(Color color) {
         return "#" + (color.R).ToString("x2") + (color.G).ToString("x2") + (color.B).ToString("x2");
      }
	}
	#endregion

	#region Public class MouseEventArgsF
	/// <summary>
	/// Copy of WinForms mouse event data with float coordinates. The parameterless constructor
	/// places it at the origin with the left button, zero clicks and zero wheel delta.
	/// </summary>
	public class MouseEventArgsF{
		public MouseEventArgsF() {
			this.X = 0f;
			this.Y = 0f;
			this.Delta = 0;
			this.Clicks = 0;
			this.Button = MouseButtons.Left;
		}
		public MouseEventArgsF(MouseButtons button, int clicks, float valueX, float valueY, int delta) {
			this.Button = button;
			this.Clicks = clicks;
			this.X = valueX;
			this.Y = valueY;
			this.Delta = delta;
		}
		/// <summary>
		/// Converts the integer pixel coordinates to float. Button, click count and wheel delta are
		/// copied unchanged.
		/// </summary>
		public static MouseEventArgsF FromMouseEventArg(MouseEventArgs args) {
			return new MouseEventArgsF(args.Button, args.Clicks, (float)args.X, (float)args.Y, args.Delta);
		}
		public MouseButtons Button;
		public int Clicks;
		public int Delta;
		public float X;
		public float Y;
	}
	#endregion

	#region Class MiscStrings
	internal class MiscStrings {
		internal MiscStrings() {
		}
		/// <summary>
		/// Removes 'url(#' and every ')', so 'url(#grad1)' yields 'grad1'. A bare id passes through
		/// unchanged, and the removals apply anywhere in the string, not only at the ends.
		/// </summary>
		internal static string IDFromString(string id) {
			id = id.Replace("url(#", "");
			id = id.Replace(")", "");
			return id;
		}
		/// <summary>
		/// Encrypts the UTF-8 bytes of str with DES and returns Base64 text. Key and IV are both
		/// built from the same key bytes through ResizeBytesArray. So the same key string and input
		/// always give the same ciphertext, and DecryptString needs that same key string.
		/// </summary>
		internal static string EncryptString(string str, string key) {
			UTF8Encoding encoding = new UTF8Encoding();
			byte[] clearText = encoding.GetBytes(str);

			DESCryptoServiceProvider des = new DESCryptoServiceProvider();
			byte[] keyByte = encoding.GetBytes(key);
			// DES Key and IV are each 8 bytes, so the provider's own lengths set the target size
			// for resizing.
			des.Key = ResizeBytesArray(keyByte, des.Key.Length);
			des.IV = ResizeBytesArray(keyByte, des.IV.Length);
			MemoryStream ms = new MemoryStream();
			ICryptoTransform encrypt = des.CreateEncryptor();
			CryptoStream cs = new CryptoStream(ms, encrypt, CryptoStreamMode.Write);
			cs.Write(clearText, 0, clearText.Length);
			// FlushFinalBlock writes the padded last block. The MemoryStream must be read after
			// it, or encryptedData would lack the final block.
			cs.FlushFinalBlock();
			byte[] encryptedData = ms.ToArray();
			cs.Close();
			ms.Close();

			return Convert.ToBase64String(encryptedData);
		}
		/// <summary>
		/// Reverses EncryptString: Base64-decodes str, decrypts with a key and IV derived the same
		/// way, and reads the plaintext as UTF-8. Input that is not valid Base64 throws
		/// FormatException.
		/// </summary>
		internal static string DecryptString(string str, string key) {
			UTF8Encoding encoding = new UTF8Encoding();

			// Set the secret key for the DES algorithm
			DESCryptoServiceProvider des = new DESCryptoServiceProvider();
			byte[] keyByte = encoding.GetBytes(key);
			des.Key = ResizeBytesArray(keyByte, des.Key.Length);
			des.IV = ResizeBytesArray(keyByte, des.IV.Length);

		// Initialize the crypto provider
		MemoryStream ms = new MemoryStream(Convert.FromBase64String(str));
		ICryptoTransform decrypt = des.CreateDecryptor();
		// In read mode, decryption happens as the StreamReader pulls bytes, so ReadToEnd drives
		// the whole decryption.
		CryptoStream cs = new CryptoStream(ms, decrypt, CryptoStreamMode.Read);

		StreamReader sr = new StreamReader(cs, Encoding.UTF8);
			string result = sr.ReadToEnd();
			sr.Close();
			cs.Close();
			ms.Close();

		return result;
		}

		/// <summary>
		/// Fits key bytes to newSize. Shorter input is copied to the front and the remaining
		/// positions stay zero. For example, a 3-byte key resized for an 8-byte DES key gives those
		/// 3 bytes followed by 5 zeros.
		/// </summary>
		private static byte[] ResizeBytesArray(byte[] bytes, int newSize) {
			byte[] newBytes = new byte[newSize];
         int i;

			if (bytes.Length < newSize) {
				// Pad the array with zeroes
				for (i=0; i<bytes.Length; i++)
               newBytes[i] = bytes[i];
				return newBytes;
			} else {
				// Xor with ks
            int x = 0;
				for (i=newSize; i<bytes.Length; i++) {
					newBytes[x++] ^= bytes[i];
					if (x>=newBytes.Length)
						x = 0;
				}
			}
         return(newBytes);
		}

		/// <summary>
		/// Splits on spaces, commas, semicolons and colons, and drops the empty pieces left by
		/// repeated separators. For example, '10, 20;;30' gives '10', '20', '30'. Tabs and newlines
		/// are not separators.
		/// </summary>
		internal static StringCollection StringListFromString(string Strings) {
			string strProc = Strings.Replace(',', ' ').Replace(';', ' ').Replace(':', ' ');
			string[] strArray = strProc.Split(new char[]{' '});
         StringCollection newColl = new StringCollection();
         foreach(string str in strArray) {
            if (str.Length!=0)
               newColl.Add(str);
         }
         return(newColl);
		}
	}
	#endregion

	#region Class MiscMath
	internal class MiscMath {
		/// <summary>
		/// 180/π, about 57.2958 degrees per radian, used by both conversion directions.
		/// </summary>
		static private double OneEightyOverPI = (360.0/(2.0*Math.PI));
		internal static double AcosInDegrees(double ratio) {
			return(RadiansToDegrees(Math.Acos(ratio)));
		}
		/// <summary>
		/// Signed angle from u to v in degrees, in -180..180. Acos of the normalised dot product
		/// gives the unsigned angle 0..180, and the sign of the cross product u.X*v.Y-u.Y*v.X
		/// decides whether it is negated. Example: u=(1,0), v=(0,-1) gives cos 0, so 90 degrees;
		/// the cross product is -1, so the result is -90. Both vectors must be non-zero, otherwise
		/// the division gives NaN.
		/// </summary>
		internal static double AngleByVectorsInDegrees2(PointF u, PointF v) {
			double cosTheta = (DotProduct2(u, v)/(Magnitude2(u) * Magnitude2(v)));
			double theta = MiscMath.AcosInDegrees(cosTheta);
			if (u.X*v.Y-u.Y*v.X<0)
				theta *= -1;
			return(theta);
		}
		internal static double AsinInDegrees(double ratio) {
			return(RadiansToDegrees(Math.Asin(ratio)));
		}
		internal static double AtanInDegrees(double ratio) {
			return(RadiansToDegrees(Math.Atan(ratio)));
		}
		/// <summary>
		/// Divides by the 180/π factor, so 180 degrees gives π.
		/// </summary>
		internal static double DegreesToRadians(double angle) {
			return angle / OneEightyOverPI;
		}
		internal static double DotProduct2(PointF u, PointF v) {
			return u.X * v.X + u.Y * v.Y;
		}
		/// <summary>
		/// Euclidean length; (3, 4) gives 5.
		/// </summary>
		internal static double Magnitude2(PointF u) {
			return Math.Sqrt(u.X * u.X + u.Y * u.Y);
		}
		internal static double RadiansToDegrees(double radians) {
			return radians * OneEightyOverPI;
		}
	}
	#endregion

	#region Class MiscWeb
	internal class MiscWeb {
		internal static string BasePathFromString(string stringFullPath) {
			int i = stringFullPath.LastIndexOf('/');
			if (i==-1)
				i = stringFullPath.LastIndexOf('\\');
			return stringFullPath.Substring(0, i+1);
		}
		/// <summary>
		/// Downloads uri into the system temp directory and returns the local file path, or the
		/// empty string on any failure, including null proxy strings. The file name is the SHA-256
		/// hex of the full URI, then '_' and the text after the last '/'. So different URLs ending
		/// in the same name get different files. An existing file with that name is returned
		/// without contacting the server, so the cache does not refresh itself.
		/// </summary>
		internal static string CacheURL(string uri, string proxyUrl, string proxyUserName, string proxyPassword) {
			WebRequest webRequest;
			try {
				webRequest = WebRequest.Create(uri);
				webRequest.Timeout = 15000; 
   
				// A proxy is set only when proxyUrl is non-empty, and credentials only when a user
				// name is also given.
				if (proxyUrl.Length>0) {
					WebProxy proxy = new WebProxy();
					proxy.Address = new Uri(proxyUrl);
					if (proxyUserName.Length>0)
						proxy.Credentials = new NetworkCredential(proxyUserName, proxyPassword);
					webRequest.Proxy = proxy;
				}			
				int i = uri.LastIndexOf('/');
				string tempPath = Path.GetFullPath(Path.GetTempPath());
				string uriHash = BitConverter.ToString(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(uri))).Replace("-", "");
				string cachePath = Path.GetFullPath(tempPath+uriHash+"_"+uri.Substring(i+1));
				// The combined path is normalised and must still lie inside the temp directory. A
				// last segment such as one containing '..\' that resolves elsewhere makes the
				// method return the empty string.
				if (!cachePath.StartsWith(tempPath, StringComparison.OrdinalIgnoreCase))
					return "";
				uri = cachePath;
				// GetResponse runs only on a cache miss, so the network is used only when the file
				// is absent.
				if (!File.Exists(uri)) {
					using (WebResponse webResponse = webRequest.GetResponse())
					using (Stream responseStream = webResponse.GetResponseStream()) {
					FileStream outputStream = new FileStream(uri, FileMode.Create);
					try {
					byte []outputBuffer = new byte[1024];
					// Copies in 1024-byte chunks until Read returns 0 at the end of the stream.
					int size = responseStream.Read(outputBuffer, 0, 1024);
					while (size>0) {
						outputStream.Write(outputBuffer, 0, size);
						size = responseStream.Read(outputBuffer, 0, 1024);
					}
					outputStream.Close();
					} catch {
						outputStream.Close();
						File.Delete(uri);
						throw;
					}
					}
				}
				return uri;
			} catch(Exception) {
         }
			return "";
		}
	}
	#endregion

	#region Class NodeString
	internal class NodeString {
		public NodeString(string nodestring) {
			_string = nodestring;
		}
		/// <summary>
		/// Returns the text before the first ':', e.g. 'svg:rect' gives 'svg'. Without a colon,
		/// IndexOf returns -1 and Substring throws ArgumentOutOfRangeException.
		/// </summary>
		public string GetPrefix() {
			int i = _string.IndexOf(':');
			return _string.Substring(0,i);
		}
		
		string _string;
	}
	#endregion

	#region Class SVG
	/// <summary>
	/// Keeps one current document. Each create call disposes the previous document, builds a new
	/// one for the viewport at the given DPI, gives it SVGUserControl, and removes any child
	/// controls left on that control.
	/// </summary>
	internal class SVG {
		internal SVG() {
		}
      internal CSVGDocument doc;
      public Control SVGUserControl;

		/// <summary>
		/// Same as the overload below, with an empty transform path.
		/// </summary>
		public ISvgDocument CreateSVGDocument(float ScreenResDpi, float viewportWidth, float viewportHeight) {
            if (doc!=null)
               doc.Dispose();
			doc = new CSVGDocument(ScreenResDpi, viewportWidth, viewportHeight, "");
			doc.SVGUserControl = SVGUserControl;
			// Child controls are cleared only when SVGUserControl has been assigned and actually
			// has children.
			if ((SVGUserControl!=null) && (doc.SVGUserControl.Controls.Count>0))
				doc.SVGUserControl.Controls.Clear();
			return doc;
		}
		
		/// <summary>
		/// xslTransformPath is passed to CSVGDocument unchanged.
		/// </summary>
		public ISvgDocument CreateSVGDocument(float ScreenResDpi, float viewportWidth, float viewportHeight, string xslTransformPath) {
            if (doc!=null)
               doc.Dispose();
			doc = new CSVGDocument(ScreenResDpi, viewportWidth, viewportHeight, xslTransformPath);
			doc.SVGUserControl = SVGUserControl;
			if ((SVGUserControl!=null) && (doc.SVGUserControl.Controls.Count>0))
				doc.SVGUserControl.Controls.Clear();
			return doc;
		}

	}
	#endregion
}
