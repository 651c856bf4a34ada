// Stand-in for the imaging toolkit's codec plug-in interface: the base class its codec loader calls
// (DefaultCodec), the result codes, and the dispatch structures it hands to a codec's native decoder.
using System;

namespace Leadtools.Codecs
{
   /// <summary>Result codes of the dispatch calls.</summary>
   public enum CodecResult
   {
      Success = 1,
      FileOpen = -2,
      FileFormat = -3,
      NotSupported = -4
   }

   /// <summary>
   /// Base of every codec plug-in; the loader creates one and calls it with a pointer to the dispatch
   /// structure of the call. A codec overrides the calls it can answer.
   /// </summary>
   public class DefaultCodec
   {
      public virtual int fltInfo(IntPtr dispatch)
      {
         return (int)CodecResult.NotSupported;
      }

      public virtual int fltLoad(IntPtr dispatch)
      {
         return (int)CodecResult.NotSupported;
      }

      public virtual int fltEnumDimensions(IntPtr dispatch)
      {
         return (int)CodecResult.NotSupported;
      }

      public virtual int fltGetDimension(IntPtr dispatch)
      {
         return (int)CodecResult.NotSupported;
      }
   }
}

namespace Leadtools.Internal
{
   // Each structure names the file of the call (a zero-terminated UTF-16 string that the loader holds).

   public unsafe struct _INFODISPATCH
   {
      public char* FileName;
   }

   public unsafe struct _LOADDISPATCH
   {
      public char* FileName;
   }

   public unsafe struct _ENUMDIMENSIONSDISPATCH
   {
      public char* FileName;
   }

   public unsafe struct _GETDIMENSIONDISPATCH
   {
      public char* FileName;
   }
}
