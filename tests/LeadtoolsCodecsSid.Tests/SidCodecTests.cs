/*
 * Loads the Sid codec by name and calls each of its four entry points with a dispatch structure
 * naming a temp file that is not MrSID. The expected FileFormat code shows that each call passed
 * its structure through to the decoder and returned the decoder's code.
 */
using System;
using System.IO;
using Leadtools.Codecs;
using Leadtools.Internal;
using Xunit;

namespace LeadtoolsCodecsSid.Tests
{
	public unsafe class SidCodecTests
	{
		[Fact]
		public void EachCallHandsItsStructureToTheDecoderAndReturnsItsCode ()
		{
			// Created as the toolkit's loader does: by name from the plug-in assembly.
			DefaultCodec codec = (DefaultCodec) Activator.CreateInstance (Type.GetType ("Leadtools.Codecs.Sid.SidCodec, Leadtools.Codecs.Sid", true));
			string file = Path.GetTempFileName ();
			try {
				// Not MrSID: only the decoder answers FileFormat; DefaultCodec's own answer is NotSupported.
				File.WriteAllText (file, "GIF89a");
				// fixed pins the path string, so the char pointer stored in all four structures
				// stays valid for the calls.
				fixed (char* name = file) {
					_INFODISPATCH info = new _INFODISPATCH { FileName = name };
					_LOADDISPATCH load = new _LOADDISPATCH { FileName = name };
					_ENUMDIMENSIONSDISPATCH enumDimensions = new _ENUMDIMENSIONSDISPATCH { FileName = name };
					_GETDIMENSIONDISPATCH getDimension = new _GETDIMENSIONDISPATCH { FileName = name };
					Assert.Equal ((int) CodecResult.FileFormat, codec.fltInfo ((IntPtr) (&info)));
					Assert.Equal ((int) CodecResult.FileFormat, codec.fltLoad ((IntPtr) (&load)));
					Assert.Equal ((int) CodecResult.FileFormat, codec.fltEnumDimensions ((IntPtr) (&enumDimensions)));
					Assert.Equal ((int) CodecResult.FileFormat, codec.fltGetDimension ((IntPtr) (&getDimension)));
				}
			}
			finally {
				File.Delete (file);
			}
		}
	}
}
