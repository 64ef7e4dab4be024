// Stand-in for the GDAL/OGR/OSR .NET bindings (gdal_csharp, ogr_csharp, osr_csharp):
// the calls into Debian's GDAL C library (libgdal.so.32, package libgdal32) that the
// OSGeo.GDAL, OSGeo.OGR and OSGeo.OSR classes of this project make, and the helpers
// that turn its strings, string lists and errors into .NET ones.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;

namespace OSGeo
{
    internal static class Native
    {
        private const string Lib = "libgdal.so.32";

        // ---- CPL: errors, strings, memory
        [DllImport(Lib)] internal static extern void CPLErrorReset();
        [DllImport(Lib)] internal static extern int CPLGetLastErrorType();
        [DllImport(Lib)] internal static extern IntPtr CPLGetLastErrorMsg();
        [DllImport(Lib)] internal static extern void VSIFree(IntPtr p);
        [DllImport(Lib)] internal static extern IntPtr CSLAddString(IntPtr list, string s);
        [DllImport(Lib)] internal static extern void CSLDestroy(IntPtr list);

        // ---- GDAL raster
        [DllImport(Lib)] internal static extern void GDALAllRegister();
        [DllImport(Lib)] internal static extern IntPtr GDALVersionInfo(string request);
        [DllImport(Lib)] internal static extern void GDALSetCacheMax(int bytes);
        [DllImport(Lib)] internal static extern IntPtr GDALOpen(string path, int access);
        [DllImport(Lib)] internal static extern void GDALClose(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALInvGeoTransform(double[] gtIn, double[] gtOut);
        [DllImport(Lib)] internal static extern void GDALApplyGeoTransform(double[] gt, double pixel, double line, out double x, out double y);
        [DllImport(Lib)] internal static extern int GDALGetRasterCount(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALGetRasterXSize(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALGetRasterYSize(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr GDALGetProjectionRef(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr GDALGetDescription(IntPtr obj);
        [DllImport(Lib)] internal static extern IntPtr GDALGetFileList(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALGetGCPCount(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr GDALGetGCPs(IntPtr ds);
        [DllImport(Lib)] internal static extern int GDALGetGeoTransform(IntPtr ds, double[] gt);
        [DllImport(Lib)] internal static extern IntPtr GDALGetDatasetDriver(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr GDALGetDriverLongName(IntPtr driver);
        [DllImport(Lib)] internal static extern IntPtr GDALGetMetadata(IntPtr obj, string domain);
        [DllImport(Lib)] internal static extern IntPtr GDALGetRasterBand(IntPtr ds, int band);
        [DllImport(Lib)] internal static extern int GDALGetRasterDataType(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetRasterBandXSize(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetRasterBandYSize(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetRasterColorInterpretation(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetBandNumber(IntPtr band);
        [DllImport(Lib)] internal static extern IntPtr GDALGetRasterUnitType(IntPtr band);
        [DllImport(Lib)] internal static extern double GDALGetRasterNoDataValue(IntPtr band, out int hasNoData);
        [DllImport(Lib)] internal static extern void GDALGetBlockSize(IntPtr band, out int x, out int y);
        [DllImport(Lib)] internal static extern IntPtr GDALGetRasterCategoryNames(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetMaskFlags(IntPtr band);
        [DllImport(Lib)] internal static extern int GDALGetOverviewCount(IntPtr band);
        [DllImport(Lib)] internal static extern IntPtr GDALGetOverview(IntPtr band, int i);
        [DllImport(Lib)] internal static extern int GDALRasterIO(IntPtr band, int rwFlag, int xOff, int yOff, int xSize, int ySize,
            IntPtr buffer, int bufXSize, int bufYSize, int bufType, int pixelSpace, int lineSpace);

        // ---- OGR vector
        [DllImport(Lib)] internal static extern void OGRRegisterAll();
        [DllImport(Lib)] internal static extern IntPtr OGROpen(string path, int update, IntPtr driverOut);
        [DllImport(Lib)] internal static extern IntPtr OGROpenShared(string path, int update, IntPtr driverOut);
        [DllImport(Lib)] internal static extern IntPtr OGRGetDriverByName(string name);
        [DllImport(Lib)] internal static extern IntPtr OGR_Dr_CreateDataSource(IntPtr driver, string name, IntPtr options);
        [DllImport(Lib)] internal static extern IntPtr OGR_Dr_Open(IntPtr driver, string name, int update);
        [DllImport(Lib)] internal static extern int OGR_DS_GetLayerCount(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_GetLayer(IntPtr ds, int i);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_GetName(IntPtr ds);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_CreateLayer(IntPtr ds, string name, IntPtr srs, int geomType, IntPtr options);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetName(IntPtr layer);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetLayerDefn(IntPtr layer);
        [DllImport(Lib)] internal static extern int OGR_L_CreateField(IntPtr layer, IntPtr fieldDefn, int approxOk);
        [DllImport(Lib)] internal static extern int OGR_L_CreateFeature(IntPtr layer, IntPtr feature);
        [DllImport(Lib)] internal static extern long OGR_L_GetFeatureCount(IntPtr layer, int force);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetFeature(IntPtr layer, long fid);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetNextFeature(IntPtr layer);
        [DllImport(Lib)] internal static extern void OGR_L_ResetReading(IntPtr layer);
        [DllImport(Lib)] internal static extern void OGR_L_SetSpatialFilter(IntPtr layer, IntPtr geometry);
        [DllImport(Lib)] internal static extern void OGR_L_SetSpatialFilterRect(IntPtr layer, double minX, double minY, double maxX, double maxY);
        [DllImport(Lib)] internal static extern int OGR_L_GetExtent(IntPtr layer, out OgrEnvelope extent, int force);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetSpatialRef(IntPtr layer);
        [DllImport(Lib)] internal static extern IntPtr OGR_FD_GetName(IntPtr defn);
        [DllImport(Lib)] internal static extern int OGR_FD_GetGeomType(IntPtr defn);
        [DllImport(Lib)] internal static extern int OGR_FD_GetFieldCount(IntPtr defn);
        [DllImport(Lib)] internal static extern IntPtr OGR_FD_GetFieldDefn(IntPtr defn, int i);
        [DllImport(Lib)] internal static extern int OGR_FD_GetFieldIndex(IntPtr defn, string name);
        [DllImport(Lib)] internal static extern IntPtr OGR_Fld_Create(string name, int type);
        [DllImport(Lib)] internal static extern void OGR_Fld_Destroy(IntPtr fieldDefn);
        [DllImport(Lib)] internal static extern void OGR_Fld_SetWidth(IntPtr fieldDefn, int width);
        [DllImport(Lib)] internal static extern void OGR_Fld_SetPrecision(IntPtr fieldDefn, int precision);
        [DllImport(Lib)] internal static extern int OGR_Fld_GetType(IntPtr fieldDefn);
        [DllImport(Lib)] internal static extern IntPtr OGR_Fld_GetNameRef(IntPtr fieldDefn);
        [DllImport(Lib)] internal static extern int OGR_Fld_GetWidth(IntPtr fieldDefn);
        [DllImport(Lib)] internal static extern int OGR_Fld_GetPrecision(IntPtr fieldDefn);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_Create(IntPtr defn);
        [DllImport(Lib)] internal static extern void OGR_F_Destroy(IntPtr feature);
        [DllImport(Lib)] internal static extern int OGR_F_GetFieldIndex(IntPtr feature, string name);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldInteger(IntPtr feature, int i, int value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldDouble(IntPtr feature, int i, double value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldString(IntPtr feature, int i, string value);
        [DllImport(Lib)] internal static extern int OGR_F_SetGeometryDirectly(IntPtr feature, IntPtr geometry);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetGeometryRef(IntPtr feature);
        [DllImport(Lib)] internal static extern int OGR_F_GetFieldAsInteger(IntPtr feature, int i);
        [DllImport(Lib)] internal static extern double OGR_F_GetFieldAsDouble(IntPtr feature, int i);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetFieldAsString(IntPtr feature, int i);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetFieldAsIntegerList(IntPtr feature, int i, out int count);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetFieldAsDoubleList(IntPtr feature, int i, out int count);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_GetFieldAsStringList(IntPtr feature, int i);
        [DllImport(Lib)] internal static extern int OGR_F_GetFieldAsDateTime(IntPtr feature, int i, out int year, out int month, out int day,
            out int hour, out int minute, out int second, out int tzFlag);
        [DllImport(Lib)] internal static extern IntPtr OGR_G_CreateGeometry(int type);
        [DllImport(Lib)] internal static extern void OGR_G_DestroyGeometry(IntPtr geometry);
        [DllImport(Lib)] internal static extern void OGR_G_AddPoint_2D(IntPtr geometry, double x, double y);
        [DllImport(Lib)] internal static extern void OGR_G_AddPoint(IntPtr geometry, double x, double y, double z);
        [DllImport(Lib)] internal static extern int OGR_G_AddGeometryDirectly(IntPtr geometry, IntPtr child);
        [DllImport(Lib)] internal static extern void OGR_G_CloseRings(IntPtr geometry);
        [DllImport(Lib)] internal static extern int OGR_G_Contains(IntPtr geometry, IntPtr other);
        [DllImport(Lib)] internal static extern int OGR_G_GetGeometryType(IntPtr geometry);

        // ---- OSR spatial references
        [DllImport(Lib)] internal static extern IntPtr OSRNewSpatialReference(string wkt);
        [DllImport(Lib)] internal static extern IntPtr OSRClone(IntPtr srs);
        [DllImport(Lib)] internal static extern void OSRRelease(IntPtr srs);
        [DllImport(Lib)] internal static extern void OSRSetAxisMappingStrategy(IntPtr srs, int strategy);
        [DllImport(Lib)] internal static extern int OSRImportFromEPSG(IntPtr srs, int epsg);
        [DllImport(Lib)] internal static extern int OSRSetFromUserInput(IntPtr srs, string definition);
        [DllImport(Lib)] internal static extern int OSRExportToWkt(IntPtr srs, out IntPtr wkt);
        [DllImport(Lib)] internal static extern int OSRExportToPrettyWkt(IntPtr srs, out IntPtr wkt, int simplify);
        [DllImport(Lib)] internal static extern IntPtr OSRGetAuthorityName(IntPtr srs, string targetKey);
        [DllImport(Lib)] internal static extern IntPtr OSRGetAuthorityCode(IntPtr srs, string targetKey);
        [DllImport(Lib)] internal static extern int OSRIsProjected(IntPtr srs);
        [DllImport(Lib)] internal static extern int OSRIsGeographic(IntPtr srs);
        [DllImport(Lib)] internal static extern double OSRGetLinearUnits(IntPtr srs, out IntPtr name);
        [DllImport(Lib)] internal static extern IntPtr OCTNewCoordinateTransformation(IntPtr source, IntPtr target);
        [DllImport(Lib)] internal static extern void OCTDestroyCoordinateTransformation(IntPtr transform);
        [DllImport(Lib)] internal static extern int OCTTransform(IntPtr transform, int count, double[] x, double[] y, double[] z);

        /// <summary>OGREnvelope as the C library lays it out.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct OgrEnvelope
        {
            public double MinX, MaxX, MinY, MaxY;
        }

        /// <summary>GDAL_GCP as the C library lays it out.</summary>
        [StructLayout(LayoutKind.Sequential)]
        internal struct GdalGcp
        {
            public IntPtr Id, Info;
            public double Pixel, Line, X, Y, Z;
        }

        private const int CeFailure = 3;

        /// <summary>A UTF-8 string owned by the library (not freed here); null for a null pointer.</summary>
        internal static string Str(IntPtr p)
        {
            if (p == IntPtr.Zero) return null;
            int n = 0;
            while (Marshal.ReadByte(p, n) != 0) n++;
            var bytes = new byte[n];
            Marshal.Copy(p, bytes, 0, n);
            return Encoding.UTF8.GetString(bytes);
        }

        /// <summary>A string the library allocated for the caller, freed after it is read.</summary>
        internal static string TakeStr(IntPtr p)
        {
            var s = Str(p);
            if (p != IntPtr.Zero) VSIFree(p);
            return s;
        }

        /// <summary>A NULL-terminated list of strings; an empty array for a null list.</summary>
        internal static string[] StrList(IntPtr list)
        {
            var result = new List<string>();
            if (list != IntPtr.Zero)
            {
                for (int i = 0; ; i++)
                {
                    var p = Marshal.ReadIntPtr(list, i * IntPtr.Size);
                    if (p == IntPtr.Zero) break;
                    result.Add(Str(p));
                }
            }
            return result.ToArray();
        }

        /// <summary>Builds a string list for option arguments; the caller frees it with CSLDestroy.</summary>
        internal static IntPtr MakeStrList(string[] items)
        {
            var list = IntPtr.Zero;
            if (items != null)
                foreach (var s in items) list = CSLAddString(list, s);
            return list;
        }

        /// <summary>The library's last error message on this thread, or the given text when it has none.</summary>
        internal static string LastError(string fallback)
        {
            var msg = Str(CPLGetLastErrorMsg());
            return string.IsNullOrEmpty(msg) ? fallback : msg;
        }

        /// <summary>Throws ApplicationException when the last call raised a failure in the library.</summary>
        internal static void ThrowIfFailed()
        {
            if (CPLGetLastErrorType() >= CeFailure)
            {
                var msg = LastError("GDAL error");
                CPLErrorReset();
                throw new ApplicationException(msg);
            }
        }
    }
}
