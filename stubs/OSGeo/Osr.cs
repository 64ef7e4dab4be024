// Stand-in for the OSGeo.OSR .NET bindings (osr_csharp): the spatial-reference members
// that MitaTia.Tap7 calls, handed on to Debian's GDAL C library (libgdal.so.32).
// Every SpatialReference keeps the traditional GIS axis order (longitude/easting first),
// as the GDAL 2 bindings did. After Osr.UseExceptions() a failed call throws
// ApplicationException instead of returning the OGR error code.
using System;
using OSGeo;

namespace OSGeo.OSR
{
    public static class Osr
    {
        internal static bool Exceptions { get; private set; }

        public static void UseExceptions()
        {
            Exceptions = true;
        }

        /// <summary>Turns any definition the library takes as user input (a name such as "WGS84", "EPSG:4267", WKT, PROJ) into WKT.</summary>
        public static int GetUserInputAsWKT(string name, out string wkt)
        {
            wkt = null;
            using (var srs = new SpatialReference(null))
            {
                Native.CPLErrorReset();
                int err = Native.OSRSetFromUserInput(srs.Handle, name);
                if (err == 0)
                {
                    IntPtr p;
                    err = Native.OSRExportToWkt(srs.Handle, out p);
                    wkt = Native.TakeStr(p);
                }
                return Check(err, "Unable to interpret spatial reference " + name);
            }
        }

        internal static int Check(int err, string what)
        {
            if (err != 0 && Exceptions)
                throw new ApplicationException(Native.LastError(what + " (OGR error " + err + ")"));
            return err;
        }
    }

    public class SpatialReference : IDisposable
    {
        private const int TraditionalGisOrder = 0; // OAMS_TRADITIONAL_GIS_ORDER

        internal IntPtr Handle { get; private set; }

        /// <summary>From WKT; null or empty gives an empty reference to import into.</summary>
        public SpatialReference(string wkt)
        {
            Native.CPLErrorReset();
            var h = Native.OSRNewSpatialReference(wkt ?? string.Empty);
            if (h == IntPtr.Zero)
                throw new ApplicationException(Native.LastError("Invalid spatial reference WKT"));
            Init(h);
        }

        private SpatialReference(IntPtr handle)
        {
            Init(handle);
        }

        private void Init(IntPtr h)
        {
            Handle = h;
            Native.OSRSetAxisMappingStrategy(h, TraditionalGisOrder);
        }

        /// <summary>An own copy of a reference that the library holds elsewhere (e.g. a layer's).</summary>
        internal static SpatialReference CloneOf(IntPtr h)
        {
            return h == IntPtr.Zero ? null : new SpatialReference(Native.OSRClone(h));
        }

        public int ImportFromEPSG(int epsg)
        {
            Native.CPLErrorReset();
            return Osr.Check(Native.OSRImportFromEPSG(Handle, epsg), "Unable to import EPSG:" + epsg);
        }

        public int ExportToPrettyWkt(out string argout, int simplify)
        {
            IntPtr p;
            Native.CPLErrorReset();
            int err = Native.OSRExportToPrettyWkt(Handle, out p, simplify);
            argout = Native.TakeStr(p);
            return Osr.Check(err, "Unable to export WKT");
        }

        public string GetAuthorityName(string targetKey)
        {
            return Native.Str(Native.OSRGetAuthorityName(Handle, targetKey));
        }

        public string GetAuthorityCode(string targetKey)
        {
            return Native.Str(Native.OSRGetAuthorityCode(Handle, targetKey));
        }

        public int IsProjected()
        {
            return Native.OSRIsProjected(Handle);
        }

        public int IsGeographic()
        {
            return Native.OSRIsGeographic(Handle);
        }

        public string GetLinearUnitsName()
        {
            IntPtr name;
            Native.OSRGetLinearUnits(Handle, out name);
            return Native.Str(name);
        }

        public void Dispose()
        {
            if (Handle != IntPtr.Zero)
            {
                Native.OSRRelease(Handle);
                Handle = IntPtr.Zero;
            }
        }
    }

    public class CoordinateTransformation : IDisposable
    {
        private IntPtr _handle;

        public CoordinateTransformation(SpatialReference src, SpatialReference dst)
        {
            Native.CPLErrorReset();
            _handle = Native.OCTNewCoordinateTransformation(src.Handle, dst.Handle);
            if (_handle == IntPtr.Zero)
                throw new ApplicationException(Native.LastError("Unable to create coordinate transformation"));
        }

        /// <summary>Transforms the point {x, y, z} in place.</summary>
        public void TransformPoint(double[] inout)
        {
            var x = new[] { inout[0] };
            var y = new[] { inout[1] };
            var z = new[] { inout.Length > 2 ? inout[2] : 0.0 };
            Transform(1, x, y, z);
            inout[0] = x[0];
            inout[1] = y[0];
            if (inout.Length > 2) inout[2] = z[0];
        }

        /// <summary>Transforms (x, y, z) into argout {x, y, z}.</summary>
        public void TransformPoint(double[] argout, double x, double y, double z)
        {
            argout[0] = x;
            argout[1] = y;
            argout[2] = z;
            TransformPoint(argout);
        }

        /// <summary>Transforms the first count points of the arrays in place.</summary>
        public void TransformPoints(int count, double[] x, double[] y, double[] z)
        {
            if (count == 0) return;
            Transform(count, x, y, z);
        }

        private void Transform(int count, double[] x, double[] y, double[] z)
        {
            Native.CPLErrorReset();
            if (Native.OCTTransform(_handle, count, x, y, z) == 0)
                Native.ThrowIfFailed();
        }

        public void Dispose()
        {
            if (_handle != IntPtr.Zero)
            {
                Native.OCTDestroyCoordinateTransformation(_handle);
                _handle = IntPtr.Zero;
            }
        }
    }
}
