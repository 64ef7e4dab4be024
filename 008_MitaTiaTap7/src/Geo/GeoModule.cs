using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Text;
using NLog;
using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Geo.GdalImplementation;
using MitaTia.Tap7.Common.Utility;
using OSGeo.GDAL;
using OSGeo.OGR;
using OSGeo.OSR;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Geo.Vector;

namespace MitaTia.Tap7.Geo {
  /// <summary>
  /// Prepares the geo module for operation.
  /// </summary>
  public class GeoModule : IGeoModule {
    private static bool _isGdalInitialized;
    private static readonly object GdalInitializationLock = new object();

    private IApplicationSettings _appSettings;

    /// <summary>
    /// Settings and factories are rebuilt on every call, but GDAL registration runs only once per
    /// process.
    /// </summary>
    public void Initialize(IApplicationSettings ia) {
      _appSettings = ia;
      // this initialization is only done once per process
      lock( GdalInitializationLock ) {
        if( !_isGdalInitialized ) {
          // Environment variables and PATH must be set before drivers are registered, so the
          // native libraries and plugins are loaded from this install.
          SetGdalEnvironment( _appSettings );

          OSGeo.GDAL.Gdal.AllRegister();
          Ogr.RegisterAll();
          _isGdalInitialized = true;

          // log the gdal environment, for diagnostics
          var gdalVersion = OSGeo.GDAL.Gdal.VersionInfo( "--version" );
          Osr.UseExceptions();
          LogManager.GetCurrentClassLogger().Info( gdalVersion );

          // Passing int.MaxValue sets the largest GDAL raster cache this call accepts.
          OSGeo.GDAL.Gdal.SetCacheMax( int.MaxValue );
        }
      }

      // Settings that already exist, including ones set by a derived class, are kept.
      if( Settings == null ) Settings = new GeoSettings();

      DefaultLandUseEncoding = new NlcdLulcEncoding();

      // construct abstract factories
      var spatialReferenceFactory = new GdalSpatialReferenceFactory( );
      // The spatial reference factory is initialized before being handed to the elevation,
      // land-use and vector factories that depend on it.
      spatialReferenceFactory.Initialize();
      SpatialReferenceFactory = spatialReferenceFactory;

      ElevationSourceFactory = new GdalElevationSourceFactory(spatialReferenceFactory);

      LulcSourceFactory = new GdalLulcFactory( spatialReferenceFactory, DefaultLandUseEncoding );

      VectorSourceFactory = new GdalVectorSourceFactory(spatialReferenceFactory);

      SurfaceFeatureSourceFactory = new SurfaceFeatureSourceFactory();

      InterpolatorFactory = new InterpolatorFactory();

      ShapefileBuilderFactory = new StudyResultShapefileBuilderFactory(  );
    }

    #region IGeoModule Members

    /// <summary>
    /// Gets the geo settings.
    /// </summary>
    /// <value>The geo settings.</value>
    public IGeoSettings Settings { get; protected set; }

    /// <summary>
    /// Gets the spatial reference factory.
    /// </summary>
    /// <value>The spatial reference factory.</value>
    public ISpatialReferenceFactory SpatialReferenceFactory { get; private set; }

    /// <summary>
    /// Gets the elevation source factory.
    /// </summary>
    /// <value>The elevation source factory.</value>
    public IElevationSourceFactory ElevationSourceFactory { get; private set; }

    /// <summary>
    /// Gets the lulc source factory.
    /// </summary>
    /// <value>The lulc source factory.</value>
    public ILulcFactory LulcSourceFactory { get; private set; }

    /// <summary>
    /// Gets the default land use encoding.
    /// </summary>
    /// <value>The default land use encoding.</value>
    public ILulcEncoding DefaultLandUseEncoding { get; private set; }

    /// <summary>
    /// Gets the surface feature source factory.
    /// </summary>
    /// <value>The surface feature source factory.</value>
    public ISurfaceFeatureSourceFactory SurfaceFeatureSourceFactory { get; private set; }

    /// <summary>
    /// Gets the vector source factory.
    /// </summary>
    /// <value>The vector source factory.</value>
    public IVectorSourceFactory VectorSourceFactory { get; private set; }

    public IInterpolatorFactory InterpolatorFactory { get; private set; }

    /// <summary>
    /// Gets the shapefile builder factory.
    /// </summary>
    /// <value>The shapefile builder factory.</value>
    public IStudyResultShapefileBuilderFactory ShapefileBuilderFactory { get; private set; }

    #endregion

    private void SetGdalEnvironment(IApplicationSettings ia) {
      // Without a root path, the process environment is left as it is and GDAL is found by the
      // normal search.
      if( ia == null || ia.GdalRootPath == null ) return;

      // The binary folder must match the process bitness, or loading the native libraries fails.
      var plat = "x86";
      if( Environment.Is64BitProcess ) {
        plat = "x64";
      }

      var gdalBinPath = Path.Combine( ia.GdalRootPath.LocalPath, plat );
      var gdalDataPath = Path.Combine( ia.GdalRootPath.LocalPath, "gdal-data" );
      var projDataPath = Path.Combine( gdalDataPath, "proj", "share" );
      var gdalPlugins = Path.Combine( gdalBinPath, "plugins" );

      // set gdal environment variables
      SetEnvironmentVariable( "GDAL_DATA", gdalDataPath );
      SetEnvironmentVariable( "GEOTIFF_CSV", gdalDataPath );
      SetEnvironmentVariable( "GDAL_DRIVER_PATH", gdalPlugins );
      SetEnvironmentVariable( "PROJ_LIB", projDataPath );

      // prepend gdal binary path to PATH environment variable
      SetPathEnvironmentVariable( gdalBinPath );
    }

    private void SetEnvironmentVariable( string envVar, string value ) {
      LogManager.GetCurrentClassLogger().Info( "set environment variable |{0}| = |{1}|", envVar, value );
      Environment.SetEnvironmentVariable( envVar, value );
    }

    /// <summary>
    /// The first PATH entry that holds gdal*.dll is replaced with this install; if none does, this
    /// install is put first. Directories that do not exist are dropped.
    /// </summary>
    private void SetPathEnvironmentVariable( string gdalBinPath ) {
      var pathRaw = Environment.GetEnvironmentVariable( "PATH" );
      if( string.IsNullOrWhiteSpace( pathRaw ) ) {
        LogManager.GetCurrentClassLogger().Error( "Error retrieving PATH environment variable" );
      } else {
        var path = pathRaw.Split( Path.PathSeparator );
        var pathList = path.ToList();

        // find index associated with a different GDAL install, if any
        Predicate<string> pred = ( strPath =>
          {
            var result = false;
            if( Directory.Exists( strPath ) ) {
              // Unreadable directories are logged and counted as having no GDAL, so PATH setup
              // keeps going.
              try {
                var files = Directory.GetFiles( strPath, "gdal*.dll" );
                result = files.Length != 0;
              } catch( Exception ex ) {
                LogManager.GetCurrentClassLogger().Error( "Exception in Directory.GetFiles: {0}", ex );
                LogManager.GetCurrentClassLogger().Error( "Exception in Directory.GetFiles for PATH component |{0}|", strPath );
              }
            }
            return result;
          } );
        var idx = pathList.FindIndex( pred );

        // if no index found, insert
        if( idx == -1 ) {
          LogManager.GetCurrentClassLogger().Info( "no prior GDAL found on PATH" );
          pathList.Insert( 0, gdalBinPath );
        } else {
          LogManager.GetCurrentClassLogger().Info( "found a GDAL DLL on PATH at |{0}|", pathList[ idx ] );
          pathList[ idx ] = gdalBinPath;
        }
        LogManager.GetCurrentClassLogger().Info( "GDAL DLL path is now |{0}|", gdalBinPath );

        var sb = new StringBuilder( pathRaw.Length );
        foreach( var item in pathList ) {
          if( Directory.Exists( item ) ) {
            sb.Append( item );
            sb.Append( Path.PathSeparator );
          } else {
            LogManager.GetCurrentClassLogger().Warn( "PATH contains a directory that does not exist: |{0}|", item );
          }
        }
        // This removes the trailing separator. If no PATH entry exists, sb is empty and Remove
        // throws.
        sb.Remove( sb.Length - 1, 1 );
        SetEnvironmentVariable( "PATH", sb.ToString() );
      }
    }
  }
}
