/*
 * Opens a single-band raster file through GDAL, reads its georeferencing and band properties into
 * this object, and closes the GDAL dataset again. The pixel data itself is not read.
 * ReadProperties runs Open, which first runs VerifyAssumptions and then CacheDatasetProperties.
 * CacheDatasetProperties fills the transforms, the spatial reference, the extents, the pixel
 * ranges, the units, NoDataValue, the pixel sizes and the Details text, in an order the later
 * steps depend on. Readers such as the in-memory buffer scheme then use DataSourceFilePath,
 * XPixelRange and RasterDataType to reopen the file and read the pixels. Dispose releases the
 * spatial reference and the two coordinate transformations built during the read.
 */
using System;
using NLog;
using OSGeo.GDAL;
using MitaTia.Tap7.Common.Utility;
using OSGeo.OSR;
using System.Text;
using System.IO;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// This class wraps Dataset, the GDAL class that abstracts a dataset.
    /// </summary>
    /// <typeparam name="TRaster">Raster, i.e. the data you want from the image. </typeparam>
    internal class GdalDataset<TRaster> : IDisposable where TRaster : struct, IConvertible
    {
        /// <summary>
        /// The data type and no-data value given here stay in effect unless the file's first band
        /// reports its own no-data value during CacheDatasetProperties.
        /// </summary>
        public GdalDataset( DataType rasterDataType, TRaster nodata )
        {
            RasterDataType = rasterDataType;
            NoDataValue = nodata;
        }

        #region Properties

        /// <summary>
        /// Both extents are in WGS84. The circumscribed box holds all four projected image corners.
        /// The inscribed box uses the innermost corner coordinate on each side.
        /// </summary>
        public IGeoBoundingBox CircumscribedExtent { get; private set; }

        public IGeoBoundingBox InscribedExtent { get; private set; }

        public string DataSourceFilePath { get; private set; }

        public Uri DataSourceAbsoluteUri { get; private set; }

        public CoordinateTransformation TransformWgs84SrsToDatasetGeo { get; private set; }

        /// <summary>
        /// Both arrays use GDAL's six-element affine layout. Index 0 and index 3 are the origin.
        /// Index 1 and index 5 are the pixel step in x and y. Index 2 and index 4 are the rotation
        /// terms.
        /// </summary>
        public double[] TransformDatasetGeoToPixel { get; private set; }

        public double[] TransformDatasetPixelToGeo { get; private set; }

        /// <summary>
        /// Built from band 1's XSize, starting at 0. The buffer scheme treats Max as the row length
        /// when it indexes pixels.
        /// </summary>
        public NumericRange<int> XPixelRange { get; private set; }

        public NumericRange<int> YPixelRange { get; private set; }

        /// <summary>
        /// Dem vertical units (e.g. ft or m)
        /// </summary>
        public string Units { get; private set; }

        /// <summary>
        /// Holds the constructor's value until CacheDatasetProperties finds a no-data value on band
        /// 1.
        /// </summary>
        public TRaster NoDataValue { get; private set; }

        public DataType RasterDataType { get; private set; }

        /// <summary>
        /// Dataset spatial reference system
        /// </summary>
        public SpatialReference Srs { get; private set; }

        /// <summary>
        /// Pixel height in meters.
        /// </summary>
        public double PixelHeight { get; private set; }

        /// <summary>
        /// Pixel width in meters.
        /// </summary>
        public double PixelWidth { get; private set; }

        /// <summary>
        /// Available only after OpenReadOnly is called.
        /// </summary>
        public string Details { get; private set; }
        #endregion

        /// <summary>
        /// Read the properties from raster image file on disk into this object. This method does not read the whole file,
        /// i.e. it merely queries the properties.
        /// </summary>
        /// <param name="path">Path to the data file on disk.</param>
        /// <returns>True on success, false otherwise</returns>
        /// <remarks>The dataset must be north up with 1 band.</remarks>
        public bool ReadProperties( string path, ISpatialReferenceFactory srsFactory )
        {
            // Reads only metadata. Calling it again on the same instance overwrites the cached
            // properties and creates new transforms.
            var ok = Open( path, srsFactory );
            return ok;
        }

        /// <summary>
        /// Open the raster image file for read only.
        /// </summary>
        /// <param name="path">Path to the data file on disk.</param>
        /// <returns>True on success, false otherwise</returns>
        /// <remarks>The dataset must be north up with 1 band.</remarks>
        private bool Open( string path, ISpatialReferenceFactory srsFactory )
        {
            // A missing file returns false before any property is touched, so a failed call on a
            // new instance leaves every property null.
            path.ThrowIfNull( "path" );
            if (!File.Exists( path ))
            {
                Logger.Error( "GdalDataset.Open - file does not exist: |{0}|", path );
                return false;
            }
            // Set before GDAL is called so that the log messages in VerifyAssumptions and
            // CacheDatasetProperties can name the file.
            DataSourceFilePath = path;
            DataSourceAbsoluteUri = new Uri( Path.GetFullPath( path ) );
            bool success = false;
            try
            {
                // The dataset is disposed right after its properties are cached. Nothing in this
                // object holds an open GDAL handle afterwards.
                var gdalDs = OSGeo.GDAL.Gdal.Open( path, Access.GA_ReadOnly );
                var verified = VerifyAssumptions( gdalDs );
                // CacheDatasetProperties runs even when verification fails, so the properties are
                // filled in either way. Success needs both steps to pass.
                success = CacheDatasetProperties( gdalDs, srsFactory ) && verified;
                gdalDs.Dispose();
            }
            catch (Exception x)
            {
                // Any exception from GDAL, from the SRS transforms or from the no-data conversion
                // ends up here, and the call returns false.
                Logger.Error( "GdalDataset.Open - path = |{0}|, exception {1}", path, x );
            }
            return success;
        }

        /// <summary>
        /// Get a human-readable description of the dataset.
        /// </summary>
        /// <returns>String with newlines.</returns>
        private string CreateDetails( Dataset gdalDs )
        {
            // Must run after the extents and TransformDatasetPixelToGeo are set, because both are
            // read below.
            if (gdalDs == null)
                throw new InvalidOperationException( "Invalid GdalDataset state; no dataset." );
            StringBuilder sb = new StringBuilder();
            const string STEP1 = "   ";
            string indent = STEP1;
            sb.AppendLine( "Projection: " + gdalDs.GetProjection() );
            sb.AppendLine( "Projection ref: " + gdalDs.GetProjectionRef() );
            sb.AppendLine( "RasterCount (bands): " + gdalDs.RasterCount );
            sb.AppendLine( "RasterSize (" + gdalDs.RasterXSize + "," + gdalDs.RasterYSize + ")" );
            sb.AppendLine( "Description: " + gdalDs.GetDescription() );
            sb.Append( "Circumscribed " );
            sb.AppendLine( CircumscribedExtent.ToString() );
            sb.Append( "Inscribed " );
            sb.AppendLine( InscribedExtent.ToString() );
            sb.AppendLine( "Files:" );
            foreach (string f in gdalDs.GetFileList())
            { sb.IndentAppendLine( indent, f ); }
            sb.AppendLine( "CPCount: " + gdalDs.GetGCPCount() );
            if (gdalDs.GetGCPCount() > 0)
            {
                foreach (GCP cp in gdalDs.GetGCPs())
                {
                    sb.IndentAppendLine( indent, "CP id:    " + cp.Id );
                    sb.IndentAppendLine( indent, "info:  " + cp.Info );
                    sb.IndentAppendLine( indent, "line:  " + cp.GCPLine );
                    sb.IndentAppendLine( indent, "pixel: " + cp.GCPPixel );
                    sb.IndentAppendLine( indent, "X:     " + cp.GCPX );
                    sb.IndentAppendLine( indent, "Y:     " + cp.GCPY );
                    sb.IndentAppendLine( indent, "Z_m:     " + cp.GCPZ );
                }
            }
            sb.AppendLine( "Transform: " );
            // Invariant culture keeps the decimal separator the same on every machine.
            foreach (double d in this.TransformDatasetPixelToGeo)
            {
                sb.IndentAppendLine( indent, d.ToString( System.Globalization.CultureInfo.InvariantCulture ) );
            }
            Driver driver = gdalDs.GetDriver();
            if (driver == null)
            {
                sb.AppendLine( "Can't get driver." );
            }
            else
            {
                sb.AppendLine( "Using driver " + driver.LongName );
            }
            sb.AppendLine( "Metadata" );
            foreach (string itm in gdalDs.GetMetadata( String.Empty ))
            {
                // Newlines are replaced with '|' so that each metadata item stays on one output
                // line.
                string s = itm.Replace( '\n', '|' );
                sb.IndentAppendLine( indent, s );
            }
            // at this point no assumption for number of bands, but typically 1
            for (int iBand = 1; iBand <= gdalDs.RasterCount; iBand++)
            {
                // Nested items use a two-step indent, which is reset to one step after each block.
                var bd = gdalDs.GetRasterBand( iBand );
                sb.AppendLine( "Band " + iBand + " :" );
                sb.IndentAppendLine( indent, "Description: " + bd.GetDescription() );
                sb.IndentAppendLine( indent, "DataType: " + bd.DataType );
                sb.IndentAppendLine( indent, "Size (" + bd.XSize + "," + bd.YSize + ")" );
                sb.IndentAppendLine( indent, "PaletteInterp: " + bd.GetRasterColorInterpretation().ToString() );
                sb.IndentAppendLine( indent, "GetBand: " + bd.GetBand() );
                sb.IndentAppendLine( indent, "Units: " + bd.GetUnitType() );
                int hasNoData;
                double noDataValue;
                bd.GetNoDataValue( out noDataValue, out hasNoData );
                bool hasNodataVal = hasNoData != 0;
                sb.IndentAppendLine( indent, "Has NoData value: " + hasNodataVal );
                sb.IndentAppendLine( indent, "NoData value: " + noDataValue );
                int blockWidth, blockHeight;
                bd.GetBlockSize( out blockWidth, out blockHeight );
                sb.IndentAppendLine( indent, "blocks: (" + blockWidth + "," + blockHeight + ")" );
                sb.IndentAppendLine( indent, "Categories: " );
                indent = STEP1 + STEP1;
                foreach (var cat in bd.GetCategoryNames())
                {
                    sb.IndentAppendLine( indent, cat );
                }
                indent = STEP1;
                int maskFlags = bd.GetMaskFlags();
                // Enum.GetName returns null when maskFlags does not equal a single defined member,
                // such as a combination of flags. The line then shows no name.
                string name = Enum.GetName( typeof( GdalBandMaskStatusFlags ), maskFlags );
                sb.IndentAppendLine( indent, "GetMaskFlags: " + name );
                indent = STEP1 + STEP1;
                for (int iOver = 0; iOver < bd.GetOverviewCount(); iOver++)
                {
                    var ov = bd.GetOverview( iOver );
                    sb.IndentAppendLine( indent, "OverView " + iOver + " :" );
                    sb.IndentAppendLine( indent, "DataType: " + ov.DataType );
                    sb.IndentAppendLine( indent, "Size (" + ov.XSize + "," + ov.YSize + ")" );
                    sb.IndentAppendLine( indent, "PaletteInterp: " + ov.GetRasterColorInterpretation().ToString() );
                }
                indent = STEP1;
            }
            return sb.ToString();
        }

        #region Private Implementation

        private NLog.Logger Logger
        {
            // A logger is fetched from NLog on every access. No logger is stored.
            get { return NLog.LogManager.GetCurrentClassLogger(); }
        }

        /// <summary>
        /// Used only to project the image corners into WGS84 when the extents are built.
        /// </summary>
        private CoordinateTransformation XformDsGeoToWgs84 { get; set; }

        /// <summary>
        /// True if the raster has a NODATA value, false otherwise.
        /// </summary>
        private bool HasRasterNoDataValue { get; set; }

        /// <summary>
        /// Set geo transform, height_meters, and region
        /// </summary>
        private bool CacheDatasetProperties( Dataset gdalDs, ISpatialReferenceFactory srsFactory )
        {
            // For a north-up image, index 5 is usually negative. The pixel-size step below takes
            // the absolute value.
            double[] pixToGeo = new double[6];
            gdalDs.GetGeoTransform( pixToGeo );
            TransformDatasetPixelToGeo = pixToGeo;
            double[] geoToPix = new double[6];
            // GDAL returns 0 when the transform cannot be inverted, for example when a pixel size
            // is zero. No geo-to-pixel transform is stored in that case.
            int ok = OSGeo.GDAL.Gdal.InvGeoTransform( pixToGeo, geoToPix );
            if (ok == 0)
            {
                Logger.Error( "GdalDataset.CacheDatasetProperties - path = |{0}|, InvGeoTransform failed", DataSourceFilePath );
                return false;
            }
            TransformDatasetGeoToPixel = geoToPix;

            // The dataset's WKT projection becomes Srs. The transforms to and from WGS84 are built
            // from it, and DevelopExtent needs them.
            string dsBoundingSrs = gdalDs.GetProjectionRef();
            Srs = new SpatialReference( dsBoundingSrs );
            var wgs84Osr = (IGdalSpatialReference)srsFactory.Wgs84SpatialReference;
            // transform from DS source to WGS84
            XformDsGeoToWgs84 = new CoordinateTransformation( Srs, wgs84Osr.OsrSrs );
            TransformWgs84SrsToDatasetGeo = new CoordinateTransformation( wgs84Osr.OsrSrs, Srs );
            var b1 = gdalDs.GetRasterBand( 1 );
            // Must follow the creation of XformDsGeoToWgs84, because PixelToExtent uses it for
            // each corner.
            DevelopExtent( b1 );
            XPixelRange = new NumericRange<int>( 0, true, b1.XSize, false );
            YPixelRange = new NumericRange<int>( 0, true, b1.YSize, false );
            // Dem units (e.g. ft or m)
            DetermineRasterUnits( b1 );

            int valid;
            double noData;
            // GDAL reports through valid whether a no-data value exists. noData is meaningful only
            // when valid is nonzero.
            b1.GetNoDataValue( out noData, out valid );
            HasRasterNoDataValue = valid != 0;
            // Convert.ChangeType can throw for a value that does not fit TRaster. Open catches
            // that and returns false.
            if (HasRasterNoDataValue)
                NoDataValue = (TRaster)Convert.ChangeType( noData, typeof( TRaster ) );

            // Index 5 is the pixel step along y and index 1 the step along x. The absolute value
            // is taken inside the method.
            PixelHeight = DeterminePixelSizeInMetersFromTransform( this.TransformDatasetPixelToGeo[5] );
            PixelWidth = DeterminePixelSizeInMetersFromTransform( this.TransformDatasetPixelToGeo[1] );

            // Runs last, so that CreateDetails can read the extents and the pixel-to-geo transform
            // set above.
            Details = CreateDetails( gdalDs );
            return true;
        }

        /// <summary>
        /// Pixel size in meters.
        /// </summary>
        private double DeterminePixelSizeInMetersFromTransform( double xformValue )
        {
            // Example: a step of -0.0001 becomes 0.0001. That is below 1.0, so it is multiplied to
            // 10.8. A step of 30 is returned unchanged.
            xformValue = Math.Abs( xformValue );
            if (xformValue < 1.0)
            {
                // not a projected system, so convert to meters
                xformValue *= 108000.0;   // assumed a vanilla world with 360 degrees...
            }
            return xformValue;
        }

        private void DetermineRasterUnits( Band b )
        {
            // Band units take precedence. The .prj file is read only when the band reports none or
            // only whitespace.
            Units = b.GetUnitType();
            if (String.IsNullOrWhiteSpace( Units ))
            {
                ReadUnitsFromPrj( this.DataSourceFilePath );
            }
        }

        private void ReadUnitsFromPrj( string path )
        {
            try
            {
                // The sidecar file has the raster's path with the extension changed to prj.
                string pathPrj = Path.ChangeExtension( path, "prj" );
                if (File.Exists( pathPrj ))
                {
                    using (StreamReader sr = new StreamReader( pathPrj ))
                    {
                        string line;
                        while ((line = sr.ReadLine()) != null)
                        {
                            // A null separator array splits on any whitespace, and empty entries
                            // are dropped. For example, "ZUNITS  METERS" gives "ZUNITS" and
                            // "METERS".
                            string[] segs = line.Split( (char[])null, StringSplitOptions.RemoveEmptyEntries );
                            if (segs.Length > 1)
                            {
                                // The key is matched without regard to case. If several zunits
                                // lines exist, the last one wins.
                                if (segs[0].ToLower() == "zunits")
                                {
                                    if (segs[1].Length > 0)
                                        Units = segs[1];
                                }
                            }
                        } // while not EOF
                    }// using
                }
            }
            catch (Exception x)
            {
                Logger.Error( "GdalDataset.ReadUnitsFromPrj - path = |{0}|, no units: {1}", this.DataSourceFilePath, x );
            }
        }

        private void DevelopExtent( Band b )
        {
            // Pixel coordinates at the band size mark the outer edge of the last row or column, so
            // the corners cover the whole image.
            CircumscribedExtent = new GeoBoundingBox();
            InscribedExtent = new GeoBoundingBox();
            var ul = PixelToExtent( 0, 0 ); // upper-left
            var ll = PixelToExtent( 0, b.YSize ); // lower-left
            var ur = PixelToExtent( b.XSize, 0 ); // upper-right
            var lr = PixelToExtent( b.XSize, b.YSize ); // lower-right
            CircumscribedExtent.Add( ul );
            CircumscribedExtent.Add( ll );
            CircumscribedExtent.Add( ur );
            CircumscribedExtent.Add( lr );
            // Left edge: the larger of the two left-corner longitudes. Example: ul.X -10.0 and
            // ll.X -9.9 give -9.9. Each side takes the innermost value the same way.
            double ulLx = Math.Max( ul.X_deg, ll.X_deg );
            double urRx = Math.Min( ur.X_deg, lr.X_deg );
            double ulLy = Math.Min( ul.Y_deg, ur.Y_deg );
            double llLy = Math.Max( ll.Y_deg, lr.Y_deg );
            IWgs84Point tl = new Wgs84Point( ulLx, ulLy );
            IWgs84Point br = new Wgs84Point( urRx, llLy );
            InscribedExtent.Add( tl );
            InscribedExtent.Add( br );
        }

        // Calculate bounding coordinates of a given pixel
        private IWgs84Point PixelToExtent( int xpix, int ypix )
        {
            // Three elements, because TransformPoint takes x, y and z in one array. z stays 0
            // here.
            double[] geoPoint = new double[3];
            // Maps the pixel or line coordinate to dataset georeferenced coordinates through the
            // affine transform.
            OSGeo.GDAL.Gdal.ApplyGeoTransform( this.TransformDatasetPixelToGeo, xpix, ypix, out geoPoint[0], out geoPoint[1] );
            // Overwrites geoPoint in place with WGS84 coordinates.
            XformDsGeoToWgs84.TransformPoint( geoPoint );
            var pt = new Wgs84Point( geoPoint[0], geoPoint[1] );
            return pt;
        }

        private bool VerifyAssumptions( Dataset gdalDs )
        {
            bool isOk = true;
            double[] geoToPix = new double[6];
            gdalDs.GetGeoTransform( geoToPix );
            // Indices 2 and 4 are the rotation terms. A nonzero value is logged, but the returned
            // result depends only on the band count below.
            if (Math.Abs( geoToPix[2] - 0.0 ) > Double.Epsilon || Math.Abs( geoToPix[4] - 0.0 ) > Double.Epsilon)
            {
                Logger.Error( "GdalDataset - path = |{0}|, image is not north-up", this.DataSourceFilePath );
            }

            // Only single-band files pass. Later code reads band 1 only.
            if (gdalDs.RasterCount != 1)
            {
                Logger.Error( "GdalDataset - path = |{0}|, expected RasterCount = 1, actual {1}", this.DataSourceFilePath, gdalDs.RasterCount );
                isOk = false;
            }
            return isOk;
        }

        #endregion

        #region Dispose pattern

        private bool IsDisposed
        {
            get;
            set;
        }

        /// <summary>
        /// See http:// msdn.microsoft.com/en-us/library/b1yfkh5e%28VS.71%29.aspx
        /// </summary>
        public void Dispose()
        {
            Dispose( true );
            System.GC.SuppressFinalize( this );
        }

        /// <summary>
        /// Dispose of this object's resources.
        /// </summary>
        /// <param name="isDisposing">A boolean value indicating whether the method has been called from Dispose (true). 
        /// If the method has been called from the finalizer (false, the default), then other objects should not be referenced because they may have already been finalized.</param>
        protected virtual void Dispose( bool isDisposing )
        {
            try
            {
                // Repeat calls do nothing, because the flag is set in finally even if cleanup
                // throws.
                if (!IsDisposed)
                {
                    if (isDisposing)
                    {
                        // dispose-only, i.e. non-finalizable logic
                        DisposeManagedResources();
                    }

                    // shared cleanup logic
                    DisposeUnmanagedResources();
                }
            }
            finally
            {
                IsDisposed = true;
            }
        }

        private void DisposeManagedResources()
        {
            // Each object is checked for null, because a failed or skipped Open can leave any of
            // them unset.
            if (Srs != null)
                Srs.Dispose();
            if (XformDsGeoToWgs84 != null)
                XformDsGeoToWgs84.Dispose();
            if (TransformWgs84SrsToDatasetGeo != null)
                TransformWgs84SrsToDatasetGeo.Dispose();
        }

        private void DisposeUnmanagedResources()
        {
        }
        #endregion
    }
}
