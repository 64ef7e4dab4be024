/*
 * Wraps one OGR feature read from a GdalVectorLayer and exposes its attributes as typed field
 * objects. The constructor builds one GdalVectorFeatureField per schema field definition. Each
 * field holds only an index and a back-reference to this feature, so every value read goes
 * straight to the wrapped OGR feature. The schema is taken from the layer on each access rather
 * than stored here, and Dispose releases the OGR feature that all field objects read through.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OSGeo.OGR;

namespace MitaTia.Tap7.Geo.Vector
{
    internal class GdalVectorFeature : IVectorFeature
    {
        private readonly GdalVectorLayer _vectorLayer;
        private readonly Feature _gdalFeature;

        public GdalVectorFeature(GdalVectorLayer vectorLayer, Feature gdalFeature)
        {
            _vectorLayer = vectorLayer;
            _gdalFeature = gdalFeature;

            // Fields are added in schema order, and GetField later indexes this list by the schema
            // index, so each definition's Index must equal its position in the list.
            var fields = new List<IVectorFeatureField>(FieldSchema.FieldDefinitions.Count);
            fields.AddRange(FieldSchema.FieldDefinitions.Select(v => new GdalVectorFeatureField(v.Index, this)));
            Fields = fields;
        }

        public IVectorFeatureSchema FieldSchema
        {
            get { return _vectorLayer.Schema; }
        }

        public IList<IVectorFeatureField> Fields { get; private set; }

        public IVectorFeatureField GetField(string fieldName)
        {
            int index;
            // An unknown name throws instead of returning null, and the message names both the
            // field and the layer.
            if(!FieldSchema.NameToIndex.TryGetValue(fieldName, out index))
            {
                throw new ArgumentException(String.Format("Invalid vector feature field name '{0}' on layer '{1}'",
                                                            fieldName, _vectorLayer.Name));
            }
            return Fields[index];
        }

        /// <summary>
        /// Field objects keep no values of their own, so reading any of them after this call reads
        /// a disposed feature.
        /// </summary>
        public void Dispose()
        {
            _gdalFeature.Dispose();
        }

        internal class GdalVectorFeatureField : IVectorFeatureField
        {
            private readonly GdalVectorFeature _feature;

            public GdalVectorFeatureField(int index, GdalVectorFeature feature)
            {
                Index = index;
                _feature = feature;
            }

            public int Index { get; private set; }

            /// <summary>
            /// Picks the OGR getter by comparing T against seven supported types in turn. For any
            /// other T, such as long or float, nothing is read and errorValue is returned; a
            /// supported read never returns errorValue.
            /// </summary>
            public T GetValue<T>(T errorValue)
            {
                if(typeof(T) == typeof(Int32))
                    return (T)Convert.ChangeType(_feature._gdalFeature.GetFieldAsInteger(Index), typeof(Int32));
                
                if(typeof(T) == typeof(Double))
                    return (T)Convert.ChangeType(_feature._gdalFeature.GetFieldAsDouble(Index), typeof(Double));
                
                if(typeof(T) == typeof(String))
                    return (T)Convert.ChangeType(_feature._gdalFeature.GetFieldAsString(Index), typeof(String));

                // Receives the element count from the list getters; the returned array is used as
                // is and len is not read afterwards.
                int len;
                if(typeof(T) == typeof(Int32[]))
                    return (T) Convert.ChangeType(_feature._gdalFeature.GetFieldAsIntegerList(Index, out len), typeof (Int32[]));

                if(typeof(T) == typeof(Double[]))
                    return (T) Convert.ChangeType(_feature._gdalFeature.GetFieldAsDoubleList(Index, out len), typeof (Double[]));

                if(typeof(T) == typeof(String[]))
                    return (T) Convert.ChangeType(_feature._gdalFeature.GetFieldAsStringList(Index), typeof (String[]));

                if(typeof(T) == typeof(DateTime)) {
                    int y, m, d, hr, min, sec, tz;
                    _feature._gdalFeature.GetFieldAsDateTime(Index, out y, out m, out d, out hr, out min, out sec, out tz);
                    var dk = DateTimeKind.Unspecified;
                    // Maps OGR's time-zone flag: 1 gives Local, 100 gives Utc, and 0 or any other
                    // flag leaves Unspecified, with the clock time not shifted.
                    switch (tz) {
                        case 0:
                            break;
                        case 1:
                            dk = DateTimeKind.Local;
                            break;
                        case 100:
                            dk = DateTimeKind.Utc;
                            break;
                    }
                    // The DateTime constructor throws ArgumentOutOfRangeException when any part is
                    // out of range, for example a month of 0.
                    var v = new DateTime(y, m, d, hr, min, sec, dk);
                    return (T) Convert.ChangeType(v, typeof (DateTime));
                }

                return errorValue;
            }
        }
    }
}
