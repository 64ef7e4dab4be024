/*
 * Maps an OGR attribute field type to the .NET type that represents one value of it. Scalar kinds
 * map to a single type, and list kinds map to an IList of the element type.
 */
using System;
using System.Collections.Generic;
using OSGeo.OGR;

namespace MitaTia.Tap7.Geo.Vector {
  internal static class GdalFieldTypeExtensions {
    public static Type GetDotNetType( this FieldType ogrFieldType ) {
      // Stays null for any field type not matched below, so callers get null rather than an
      // exception.
      var t = default( Type );
      switch( ogrFieldType ) {
        // A binary field maps to a single Byte, not a byte array.
        case FieldType.OFTBinary:
          t = typeof( Byte );
          break;

        case FieldType.OFTDate:
        case FieldType.OFTDateTime:
        case FieldType.OFTTime:
          t = typeof( DateTime );
          break;

        case FieldType.OFTInteger:
          t = typeof( Int32 );
          break;

        case FieldType.OFTIntegerList:
          t = typeof( IList<Int32> );
          break;

        case FieldType.OFTReal:
          t = typeof( Double );
          break;

        case FieldType.OFTRealList:
          t = typeof( IList<Double> );
          break;

        case FieldType.OFTString:
        case FieldType.OFTWideString:
          t = typeof( String );
          break;

        case FieldType.OFTStringList:
        case FieldType.OFTWideStringList:
          t = typeof( IList<String> );
          break;
      }

      return t;
    }
  }
}
