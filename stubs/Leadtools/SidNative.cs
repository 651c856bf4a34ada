// Stand-in for the native MrSID decoder that the Sid codec calls; the decoder is not rebuilt here.
// It opens the file named in the structure and tells a MrSID file (signature "msid") from any other;
// it decodes nothing, so for a MrSID file only fltInfo succeeds.
using System;
using System.IO;
using Leadtools.Codecs;

namespace Leadtools.Internal
{
   public static unsafe class SidNative
   {
      public static CodecResult fltInfo(_INFODISPATCH* dispatch)
      {
         return Check(dispatch->FileName, CodecResult.Success);
      }

      public static CodecResult fltLoad(_LOADDISPATCH* dispatch)
      {
         return Check(dispatch->FileName, CodecResult.NotSupported);
      }

      public static CodecResult fltEnumDimensions(_ENUMDIMENSIONSDISPATCH* dispatch)
      {
         return Check(dispatch->FileName, CodecResult.NotSupported);
      }

      public static CodecResult fltGetDimension(_GETDIMENSIONDISPATCH* dispatch)
      {
         return Check(dispatch->FileName, CodecResult.NotSupported);
      }

      /// <summary>
      /// Reads the signature of the file: FileOpen if it can't be read, FileFormat if it isn't a MrSID
      /// file, else the given result.
      /// </summary>
      private static CodecResult Check(char* fileName, CodecResult result)
      {
         byte[] signature = new byte[4];
         int count;
         try
         {
            using (FileStream stream = File.OpenRead(new string(fileName)))
               count = stream.Read(signature, 0, signature.Length);
         }
         catch (Exception)
         {
            return CodecResult.FileOpen;
         }
         if (count < 4 || signature[0] != 'm' || signature[1] != 's' || signature[2] != 'i' || signature[3] != 'd')
            return CodecResult.FileFormat;
         return result;
      }
   }
}
