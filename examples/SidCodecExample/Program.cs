using System;
using System.IO;
using System.Reflection;
using Leadtools.Codecs;
using Leadtools.Internal;

namespace SidCodecExample
{
	/// <summary>
	/// Does the host's part, the toolkit's codec loader: loads the Sid plug-in assembly, creates its codec,
	/// and calls each dispatch method for the file named on the command line.
	/// </summary>
	static class Program
	{
		static unsafe int Main (string[] args)
		{
			if (args.Length < 1) {
				Console.Error.WriteLine ("usage: SidCodecExample file");
				return 2;
			}
			Assembly plugin = Assembly.LoadFrom (Path.Combine (AppDomain.CurrentDomain.BaseDirectory, "Leadtools.Codecs.Sid.dll"));
			DefaultCodec codec = (DefaultCodec) Activator.CreateInstance (plugin.GetType ("Leadtools.Codecs.Sid.SidCodec", true));
			fixed (char* fileName = args [0]) {
				_INFODISPATCH info = new _INFODISPATCH { FileName = fileName };
				_LOADDISPATCH load = new _LOADDISPATCH { FileName = fileName };
				_ENUMDIMENSIONSDISPATCH enumDimensions = new _ENUMDIMENSIONSDISPATCH { FileName = fileName };
				_GETDIMENSIONDISPATCH getDimension = new _GETDIMENSIONDISPATCH { FileName = fileName };
				Print ("fltInfo", codec.fltInfo ((IntPtr) (&info)));
				Print ("fltLoad", codec.fltLoad ((IntPtr) (&load)));
				Print ("fltEnumDimensions", codec.fltEnumDimensions ((IntPtr) (&enumDimensions)));
				Print ("fltGetDimension", codec.fltGetDimension ((IntPtr) (&getDimension)));
			}
			return 0;
		}

		static void Print (string call, int code)
		{
			Console.WriteLine ("{0}: {1} ({2})", call, code, (CodecResult) code);
		}
	}
}
