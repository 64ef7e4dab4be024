// Stand-in for the OSGeo.OGR .NET bindings (ogr_csharp): the vector members that
// MitaTia.Tap7 calls, handed on to Debian's GDAL C library (libgdal.so.32).
// Layers, layer definitions, their field definitions and a feature's geometry belong to
// their owner, so their Dispose releases nothing. A call that fails in the library
// surfaces as ApplicationException; calls that return an OGR error code hand it back.
using System;
using System.Runtime.InteropServices;
using OSGeo;
using OSGeo.OSR;

namespace OSGeo.OGR
{
    public enum FieldType
    {
        OFTInteger = 0, OFTIntegerList = 1, OFTReal = 2, OFTRealList = 3, OFTString = 4, OFTStringList = 5,
        OFTWideString = 6, OFTWideStringList = 7, OFTBinary = 8, OFTDate = 9, OFTTime = 10, OFTDateTime = 11,
        OFTInteger64 = 12, OFTInteger64List = 13
    }

    /// <summary>
    /// Only the 2D types, wkbNone and wkbLinearRing have names here, so a code such as the 2.5D
    /// point type that the library reports through GetGeomType or GetGeometryType casts to an
    /// unnamed value in this stub, unlike the real bindings, which name it (for example
    /// wkbPoint25D).
    /// </summary>
    public enum wkbGeometryType
    {
        wkbUnknown = 0, wkbPoint = 1, wkbLineString = 2, wkbPolygon = 3, wkbMultiPoint = 4,
        wkbMultiLineString = 5, wkbMultiPolygon = 6, wkbGeometryCollection = 7, wkbNone = 100, wkbLinearRing = 101
    }

    public static class Ogr
    {
        public const int OGRERR_NONE = 0;

        public static void RegisterAll()
        {
            Native.OGRRegisterAll();
        }

        /// <summary>update 0 opens read-only; null when no driver can open the file.</summary>
        public static DataSource Open(string path, int update)
        {
            Native.CPLErrorReset();
            return DataSource.From(Native.OGROpen(path, update, IntPtr.Zero));
        }

        /// <summary>As Open, but shares one handle among all who open the same path.</summary>
        public static DataSource OpenShared(string path, int update)
        {
            Native.CPLErrorReset();
            return DataSource.From(Native.OGROpenShared(path, update, IntPtr.Zero));
        }

        public static Driver GetDriverByName(string name)
        {
            var h = Native.OGRGetDriverByName(name);
            return h == IntPtr.Zero ? null : new Driver(h);
        }
    }

    public class Driver : IDisposable
    {
        private readonly IntPtr _handle;

        internal Driver(IntPtr handle)
        {
            _handle = handle;
        }

        public DataSource CreateDataSource(string path, string[] options)
        {
            var opts = Native.MakeStrList(options);
            Native.CPLErrorReset();
            var h = Native.OGR_Dr_CreateDataSource(_handle, path, opts);
            Native.CSLDestroy(opts);
            if (h == IntPtr.Zero)
                throw new ApplicationException(Native.LastError("Unable to create data source " + path));
            return new DataSource(h);
        }

        public DataSource Open(string path, int update)
        {
            Native.CPLErrorReset();
            return DataSource.From(Native.OGR_Dr_Open(_handle, path, update));
        }

        public void Dispose()
        {
        }
    }

    /// <summary>An open vector data source; Dispose closes it (writing out what was created).</summary>
    public class DataSource : IDisposable
    {
        private IntPtr _handle;

        internal DataSource(IntPtr handle)
        {
            _handle = handle;
        }

        internal static DataSource From(IntPtr h)
        {
            if (h == IntPtr.Zero)
            {
                Native.ThrowIfFailed();
                return null;
            }
            return new DataSource(h);
        }

        public int GetLayerCount()
        {
            return Native.OGR_DS_GetLayerCount(_handle);
        }

        public Layer GetLayerByIndex(int index)
        {
            var h = Native.OGR_DS_GetLayer(_handle, index);
            return h == IntPtr.Zero ? null : new Layer(h);
        }

        public string GetName()
        {
            return Native.Str(Native.OGR_DS_GetName(_handle));
        }

        public Layer CreateLayer(string name, SpatialReference srs, wkbGeometryType geomType, string[] options)
        {
            var opts = Native.MakeStrList(options);
            Native.CPLErrorReset();
            var h = Native.OGR_DS_CreateLayer(_handle, name, srs == null ? IntPtr.Zero : srs.Handle, (int)geomType, opts);
            Native.CSLDestroy(opts);
            if (h == IntPtr.Zero)
                throw new ApplicationException(Native.LastError("Unable to create layer " + name));
            return new Layer(h);
        }

        public void Dispose()
        {
            if (_handle != IntPtr.Zero)
            {
                Native.GDALClose(_handle);
                _handle = IntPtr.Zero;
            }
        }
    }

    /// <summary>Bounds of a layer.</summary>
    public class Envelope
    {
        public double MinX { get; set; }
        public double MaxX { get; set; }
        public double MinY { get; set; }
        public double MaxY { get; set; }
    }

    public class Layer : IDisposable
    {
        private readonly IntPtr _handle;

        internal Layer(IntPtr handle)
        {
            _handle = handle;
        }

        public string GetName()
        {
            return Native.Str(Native.OGR_L_GetName(_handle));
        }

        public FeatureDefn GetLayerDefn()
        {
            return new FeatureDefn(Native.OGR_L_GetLayerDefn(_handle));
        }

        public int CreateField(FieldDefn fieldDefn, int approxOk)
        {
            Native.CPLErrorReset();
            return Native.OGR_L_CreateField(_handle, fieldDefn.Handle, approxOk);
        }

        public int CreateFeature(Feature feature)
        {
            Native.CPLErrorReset();
            return Native.OGR_L_CreateFeature(_handle, feature.Handle);
        }

        public long GetFeatureCount(int force)
        {
            return Native.OGR_L_GetFeatureCount(_handle, force);
        }

        /// <summary>The feature with the given id, or null; the caller owns it.</summary>
        public Feature GetFeature(long fid)
        {
            Native.CPLErrorReset();
            return Feature.From(Native.OGR_L_GetFeature(_handle, fid));
        }

        /// <summary>The next feature that passes the spatial filter, or null at the end; the caller owns it.</summary>
        public Feature GetNextFeature()
        {
            Native.CPLErrorReset();
            return Feature.From(Native.OGR_L_GetNextFeature(_handle));
        }

        public void ResetReading()
        {
            Native.OGR_L_ResetReading(_handle);
        }

        /// <summary>The layer keeps its own copy of the geometry; null clears the filter.</summary>
        public void SetSpatialFilter(Geometry filter)
        {
            Native.CPLErrorReset();
            Native.OGR_L_SetSpatialFilter(_handle, filter == null ? IntPtr.Zero : filter.Handle);
            Native.ThrowIfFailed();
        }

        public void SetSpatialFilterRect(double minX, double minY, double maxX, double maxY)
        {
            Native.CPLErrorReset();
            Native.OGR_L_SetSpatialFilterRect(_handle, minX, minY, maxX, maxY);
            Native.ThrowIfFailed();
        }

        public int GetExtent(Envelope extent, int force)
        {
            Native.OgrEnvelope e;
            Native.CPLErrorReset();
            int err = Native.OGR_L_GetExtent(_handle, out e, force);
            extent.MinX = e.MinX;
            extent.MaxX = e.MaxX;
            extent.MinY = e.MinY;
            extent.MaxY = e.MaxY;
            return err;
        }

        /// <summary>A copy of the layer's spatial reference (the caller disposes it), or null when it has none.</summary>
        public SpatialReference GetSpatialRef()
        {
            return SpatialReference.CloneOf(Native.OGR_L_GetSpatialRef(_handle));
        }

        public void Dispose()
        {
        }
    }

    public class FeatureDefn : IDisposable
    {
        internal IntPtr Handle { get; private set; }

        internal FeatureDefn(IntPtr handle)
        {
            Handle = handle;
        }

        public string GetName()
        {
            return Native.Str(Native.OGR_FD_GetName(Handle));
        }

        public wkbGeometryType GetGeomType()
        {
            return (wkbGeometryType)Native.OGR_FD_GetGeomType(Handle);
        }

        public int GetFieldCount()
        {
            return Native.OGR_FD_GetFieldCount(Handle);
        }

        public FieldDefn GetFieldDefn(int i)
        {
            var h = Native.OGR_FD_GetFieldDefn(Handle, i);
            return h == IntPtr.Zero ? null : new FieldDefn(h, false);
        }

        /// <summary>-1 when there is no field of that name.</summary>
        public int GetFieldIndex(string name)
        {
            return Native.OGR_FD_GetFieldIndex(Handle, name);
        }

        public void Dispose()
        {
        }
    }

    public class FieldDefn : IDisposable
    {
        private readonly bool _owned;

        internal IntPtr Handle { get; private set; }

        public FieldDefn(string name, FieldType type)
        {
            Handle = Native.OGR_Fld_Create(name, (int)type);
            _owned = true;
        }

        internal FieldDefn(IntPtr handle, bool owned)
        {
            Handle = handle;
            _owned = owned;
        }

        public void SetWidth(int width)
        {
            Native.OGR_Fld_SetWidth(Handle, width);
        }

        public void SetPrecision(int precision)
        {
            Native.OGR_Fld_SetPrecision(Handle, precision);
        }

        public FieldType GetFieldType()
        {
            return (FieldType)Native.OGR_Fld_GetType(Handle);
        }

        public string GetName()
        {
            return Native.Str(Native.OGR_Fld_GetNameRef(Handle));
        }

        public int GetWidth()
        {
            return Native.OGR_Fld_GetWidth(Handle);
        }

        public int GetPrecision()
        {
            return Native.OGR_Fld_GetPrecision(Handle);
        }

        public void Dispose()
        {
            if (_owned && Handle != IntPtr.Zero)
            {
                Native.OGR_Fld_Destroy(Handle);
                Handle = IntPtr.Zero;
            }
        }
    }

    public class Feature : IDisposable
    {
        internal IntPtr Handle { get; private set; }

        /// <summary>A new, empty feature with the fields of the definition.</summary>
        public Feature(FeatureDefn defn)
        {
            Handle = Native.OGR_F_Create(defn.Handle);
        }

        private Feature(IntPtr handle)
        {
            Handle = handle;
        }

        internal static Feature From(IntPtr h)
        {
            if (h == IntPtr.Zero)
            {
                Native.ThrowIfFailed();
                return null;
            }
            return new Feature(h);
        }

        /// <summary>-1 when there is no field of that name.</summary>
        public int GetFieldIndex(string name)
        {
            return Native.OGR_F_GetFieldIndex(Handle, name);
        }

        private int IndexOf(string name)
        {
            int i = GetFieldIndex(name);
            if (i < 0) throw new ApplicationException("No such field: " + name);
            return i;
        }

        public void SetField(string name, int value)
        {
            Native.OGR_F_SetFieldInteger(Handle, IndexOf(name), value);
        }

        public void SetField(string name, double value)
        {
            Native.OGR_F_SetFieldDouble(Handle, IndexOf(name), value);
        }

        public void SetField(string name, string value)
        {
            Native.OGR_F_SetFieldString(Handle, IndexOf(name), value);
        }

        /// <summary>The feature takes the geometry over; it must not be disposed by the caller afterwards.</summary>
        public int SetGeometryDirectly(Geometry geom)
        {
            int err = Native.OGR_F_SetGeometryDirectly(Handle, geom == null ? IntPtr.Zero : geom.Release());
            return err;
        }

        /// <summary>The feature's own geometry (not a copy), or null.</summary>
        public Geometry GetGeometryRef()
        {
            var h = Native.OGR_F_GetGeometryRef(Handle);
            return h == IntPtr.Zero ? null : new Geometry(h, false);
        }

        public int GetFieldAsInteger(int i)
        {
            return Native.OGR_F_GetFieldAsInteger(Handle, i);
        }

        public int GetFieldAsInteger(string name)
        {
            return GetFieldAsInteger(IndexOf(name));
        }

        public double GetFieldAsDouble(int i)
        {
            return Native.OGR_F_GetFieldAsDouble(Handle, i);
        }

        public double GetFieldAsDouble(string name)
        {
            return GetFieldAsDouble(IndexOf(name));
        }

        public string GetFieldAsString(int i)
        {
            return Native.Str(Native.OGR_F_GetFieldAsString(Handle, i));
        }

        public string GetFieldAsString(string name)
        {
            return GetFieldAsString(IndexOf(name));
        }

        public int[] GetFieldAsIntegerList(int i, out int count)
        {
            var p = Native.OGR_F_GetFieldAsIntegerList(Handle, i, out count);
            var result = new int[count];
            if (count > 0) Marshal.Copy(p, result, 0, count);
            return result;
        }

        public double[] GetFieldAsDoubleList(int i, out int count)
        {
            var p = Native.OGR_F_GetFieldAsDoubleList(Handle, i, out count);
            var result = new double[count];
            if (count > 0) Marshal.Copy(p, result, 0, count);
            return result;
        }

        public string[] GetFieldAsStringList(int i)
        {
            return Native.StrList(Native.OGR_F_GetFieldAsStringList(Handle, i));
        }

        /// <summary>tzFlag: 0 unknown, 1 local time, 100 UTC (100 + n quarter hours east of it).</summary>
        public void GetFieldAsDateTime(int i, out int year, out int month, out int day, out int hour, out int minute,
            out int second, out int tzFlag)
        {
            Native.OGR_F_GetFieldAsDateTime(Handle, i, out year, out month, out day, out hour, out minute, out second, out tzFlag);
        }

        public void Dispose()
        {
            if (Handle != IntPtr.Zero)
            {
                Native.OGR_F_Destroy(Handle);
                Handle = IntPtr.Zero;
            }
        }
    }

    public class Geometry : IDisposable
    {
        private bool _owned;

        internal IntPtr Handle { get; private set; }

        public Geometry(wkbGeometryType type)
        {
            Handle = Native.OGR_G_CreateGeometry((int)type);
            _owned = true;
        }

        internal Geometry(IntPtr handle, bool owned)
        {
            Handle = handle;
            _owned = owned;
        }

        /// <summary>Hands the geometry to a new owner in the library.</summary>
        internal IntPtr Release()
        {
            _owned = false;
            return Handle;
        }

        public void AddPoint_2D(double x, double y)
        {
            Native.OGR_G_AddPoint_2D(Handle, x, y);
        }

        public void AddPoint(double x, double y, double z)
        {
            Native.OGR_G_AddPoint(Handle, x, y, z);
        }

        /// <summary>This geometry takes the other over (e.g. a ring into a polygon).</summary>
        public int AddGeometryDirectly(Geometry other)
        {
            return Native.OGR_G_AddGeometryDirectly(Handle, other.Release());
        }

        public void CloseRings()
        {
            Native.OGR_G_CloseRings(Handle);
        }

        public bool Contains(Geometry other)
        {
            Native.CPLErrorReset();
            var result = Native.OGR_G_Contains(Handle, other.Handle) != 0;
            Native.ThrowIfFailed();
            return result;
        }

        public wkbGeometryType GetGeometryType()
        {
            return (wkbGeometryType)Native.OGR_G_GetGeometryType(Handle);
        }

        public void Dispose()
        {
            if (_owned && Handle != IntPtr.Zero)
                Native.OGR_G_DestroyGeometry(Handle);
            Handle = IntPtr.Zero;
            _owned = false;
        }
    }
}
