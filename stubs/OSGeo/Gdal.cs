// Stand-in for the OSGeo.GDAL .NET bindings (gdal_csharp): the raster members that
// MitaTia.Tap7 calls, each handed on to Debian's GDAL C library (libgdal.so.32).
// A call that fails in the library surfaces as ApplicationException; calls that return a
// CPLErr hand the code back to the caller.
using System;
using System.Runtime.InteropServices;
using OSGeo;

namespace OSGeo.GDAL
{
    public enum DataType
    {
        GDT_Unknown = 0, GDT_Byte = 1, GDT_UInt16 = 2, GDT_Int16 = 3, GDT_UInt32 = 4, GDT_Int32 = 5,
        GDT_Float32 = 6, GDT_Float64 = 7, GDT_CInt16 = 8, GDT_CInt32 = 9, GDT_CFloat32 = 10, GDT_CFloat64 = 11
    }

    public enum Access { GA_ReadOnly = 0, GA_Update = 1 }

    public enum CPLErr { CE_None = 0, CE_Debug = 1, CE_Warning = 2, CE_Failure = 3, CE_Fatal = 4 }

    public enum ColorInterp
    {
        GCI_Undefined = 0, GCI_GrayIndex = 1, GCI_PaletteIndex = 2, GCI_RedBand = 3, GCI_GreenBand = 4,
        GCI_BlueBand = 5, GCI_AlphaBand = 6, GCI_HueBand = 7, GCI_SaturationBand = 8, GCI_LightnessBand = 9,
        GCI_CyanBand = 10, GCI_MagentaBand = 11, GCI_YellowBand = 12, GCI_BlackBand = 13,
        GCI_YCbCr_YBand = 14, GCI_YCbCr_CbBand = 15, GCI_YCbCr_CrBand = 16
    }

    public static class Gdal
    {
        public static void AllRegister()
        {
            Native.GDALAllRegister();
        }

        public static string VersionInfo(string request)
        {
            return Native.Str(Native.GDALVersionInfo(request));
        }

        public static void SetCacheMax(int bytes)
        {
            Native.GDALSetCacheMax(bytes);
        }

        public static Dataset Open(string path, Access access)
        {
            Native.CPLErrorReset();
            var h = Native.GDALOpen(path, (int)access);
            if (h == IntPtr.Zero)
                throw new ApplicationException(Native.LastError("Unable to open " + path));
            return new Dataset(h);
        }

        /// <summary>Returns 1 on success, 0 when the transform cannot be inverted.</summary>
        public static int InvGeoTransform(double[] gtIn, double[] gtOut)
        {
            return Native.GDALInvGeoTransform(gtIn, gtOut);
        }

        public static void ApplyGeoTransform(double[] geoTransform, double pixel, double line, out double x, out double y)
        {
            Native.GDALApplyGeoTransform(geoTransform, pixel, line, out x, out y);
        }
    }

    /// <summary>A ground control point of a dataset.</summary>
    public class GCP
    {
        public string Id { get; set; }
        public string Info { get; set; }
        public double GCPPixel { get; set; }
        public double GCPLine { get; set; }
        public double GCPX { get; set; }
        public double GCPY { get; set; }
        public double GCPZ { get; set; }
    }

    public class Driver
    {
        private readonly IntPtr _handle;

        internal Driver(IntPtr handle)
        {
            _handle = handle;
        }

        public string LongName
        {
            get { return Native.Str(Native.GDALGetDriverLongName(_handle)); }
        }
    }

    /// <summary>An open raster dataset; Dispose closes it.</summary>
    public class Dataset : IDisposable
    {
        private IntPtr _handle;

        internal Dataset(IntPtr handle)
        {
            _handle = handle;
        }

        public int RasterCount { get { return Native.GDALGetRasterCount(_handle); } }
        public int RasterXSize { get { return Native.GDALGetRasterXSize(_handle); } }
        public int RasterYSize { get { return Native.GDALGetRasterYSize(_handle); } }

        public string GetProjection()
        {
            return GetProjectionRef();
        }

        public string GetProjectionRef()
        {
            return Native.Str(Native.GDALGetProjectionRef(_handle)) ?? string.Empty;
        }

        public string GetDescription()
        {
            return Native.Str(Native.GDALGetDescription(_handle));
        }

        public string[] GetFileList()
        {
            var list = Native.GDALGetFileList(_handle);
            var files = Native.StrList(list);
            Native.CSLDestroy(list);
            return files;
        }

        public int GetGCPCount()
        {
            return Native.GDALGetGCPCount(_handle);
        }

        public GCP[] GetGCPs()
        {
            int n = GetGCPCount();
            var result = new GCP[n];
            var p = Native.GDALGetGCPs(_handle);
            int size = Marshal.SizeOf(typeof(Native.GdalGcp));
            for (int i = 0; i < n; i++)
            {
                var g = (Native.GdalGcp)Marshal.PtrToStructure(new IntPtr(p.ToInt64() + i * size), typeof(Native.GdalGcp));
                result[i] = new GCP
                {
                    Id = Native.Str(g.Id), Info = Native.Str(g.Info),
                    GCPPixel = g.Pixel, GCPLine = g.Line, GCPX = g.X, GCPY = g.Y, GCPZ = g.Z
                };
            }
            return result;
        }

        /// <summary>Fills the six geotransform coefficients; the library's default (0,1,0,0,0,1) when the dataset has none.</summary>
        public void GetGeoTransform(double[] argout)
        {
            Native.GDALGetGeoTransform(_handle, argout);
        }

        public Driver GetDriver()
        {
            var h = Native.GDALGetDatasetDriver(_handle);
            return h == IntPtr.Zero ? null : new Driver(h);
        }

        public string[] GetMetadata(string domain)
        {
            return Native.StrList(Native.GDALGetMetadata(_handle, domain));
        }

        /// <summary>The 1-based band; the band belongs to this dataset.</summary>
        public Band GetRasterBand(int band)
        {
            Native.CPLErrorReset();
            var h = Native.GDALGetRasterBand(_handle, band);
            Native.ThrowIfFailed();
            return h == IntPtr.Zero ? null : new Band(h);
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

    /// <summary>A raster band, owned by its dataset (Dispose releases nothing).</summary>
    public class Band : IDisposable
    {
        private readonly IntPtr _handle;

        internal Band(IntPtr handle)
        {
            _handle = handle;
        }

        public DataType DataType { get { return (DataType)Native.GDALGetRasterDataType(_handle); } }
        public int XSize { get { return Native.GDALGetRasterBandXSize(_handle); } }
        public int YSize { get { return Native.GDALGetRasterBandYSize(_handle); } }

        public string GetDescription()
        {
            return Native.Str(Native.GDALGetDescription(_handle));
        }

        public ColorInterp GetRasterColorInterpretation()
        {
            return (ColorInterp)Native.GDALGetRasterColorInterpretation(_handle);
        }

        public int GetBand()
        {
            return Native.GDALGetBandNumber(_handle);
        }

        public string GetUnitType()
        {
            return Native.Str(Native.GDALGetRasterUnitType(_handle)) ?? string.Empty;
        }

        public void GetNoDataValue(out double val, out int hasval)
        {
            val = Native.GDALGetRasterNoDataValue(_handle, out hasval);
        }

        public void GetBlockSize(out int blockXSize, out int blockYSize)
        {
            Native.GDALGetBlockSize(_handle, out blockXSize, out blockYSize);
        }

        public string[] GetCategoryNames()
        {
            return Native.StrList(Native.GDALGetRasterCategoryNames(_handle));
        }

        public int GetMaskFlags()
        {
            return Native.GDALGetMaskFlags(_handle);
        }

        public int GetOverviewCount()
        {
            return Native.GDALGetOverviewCount(_handle);
        }

        public Band GetOverview(int i)
        {
            var h = Native.GDALGetOverview(_handle, i);
            return h == IntPtr.Zero ? null : new Band(h);
        }

        /// <summary>Reads a window of the band into buffer, converted to bufType; spacing 0 means packed.</summary>
        public CPLErr ReadRaster(int xOff, int yOff, int xSize, int ySize, IntPtr buffer, int bufXSize, int bufYSize,
            DataType bufType, int pixelSpace, int lineSpace)
        {
            Native.CPLErrorReset();
            return (CPLErr)Native.GDALRasterIO(_handle, 0, xOff, yOff, xSize, ySize, buffer, bufXSize, bufYSize,
                (int)bufType, pixelSpace, lineSpace);
        }

        /// <summary>
        /// The real gdal_csharp Band frees nothing on Dispose either, but it also clears its native
        /// pointer, so a disposed band can no longer be used. This empty body keeps the handle, so
        /// calls still reach the library after Dispose.
        /// </summary>
        public void Dispose()
        {
        }
    }
}
