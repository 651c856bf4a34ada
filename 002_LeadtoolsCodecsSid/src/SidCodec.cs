/*
 * Casts each raw dispatch pointer to the matching native dispatch structure and passes it to the
 * same-named SidNative function, returning that call's result as an int.
 */
using System;
using Leadtools.Internal;

namespace Leadtools.Codecs.Sid
{
   class SidCodec : DefaultCodec
   {
      public SidCodec()
      {
      }

      /// <summary>
      /// The pointer cast is unchecked, so callers must pass a pointer to the structure each method
      /// expects.
      /// </summary>
      public unsafe override int fltInfo(IntPtr dispatch)
      {
         return (int)SidNative.fltInfo((_INFODISPATCH*)dispatch);
      }

      public unsafe override int fltLoad(IntPtr dispatch)
      {
         return (int)SidNative.fltLoad((_LOADDISPATCH*)dispatch);
      }

      public unsafe override int fltEnumDimensions(IntPtr dispatch)
      {
         return (int)SidNative.fltEnumDimensions((_ENUMDIMENSIONSDISPATCH*)dispatch);
      }

      public unsafe override int fltGetDimension(IntPtr dispatch)
      {
         return (int)SidNative.fltGetDimension((_GETDIMENSIONDISPATCH*)dispatch);
      }
   }
}
