using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo {
    /// <summary>
    /// Raised when a provided elevation raster cannot be supported.
    /// </summary>
    public class ElevationSourceNotSupportedException : Common.Tap7Exception {
        public ElevationSourceNotSupportedException() : this(null) { }
        public ElevationSourceNotSupportedException(string message) : this(message, null) { }
        public ElevationSourceNotSupportedException(string message, Exception inner) : base(message, inner) { }
    }

    /// <summary>
    /// Raised when a <see cref="ILulcMultiSource"/> contains a source represented by a <see cref="ILulcSource"/>
    /// object that cannot be supported by an implementation of <see cref="ILulcMultiSource"/>.
    /// </summary>
    public class LulcSourceNotSupportedException : Common.Tap7Exception {
        public LulcSourceNotSupportedException() : this(null) { }
        public LulcSourceNotSupportedException(string message) : this(message, null) { }
        public LulcSourceNotSupportedException(string message, Exception inner) : base(message, inner) { }
    }

    /// <summary>
    /// Binding providing multiple <see cref="ILulcSource"/> instances as a single <see cref="ILulcSource"/>
    /// instance. The sources covering a particular latitude and longitude are consulted in turn and the
    /// first valid value is used as the return value of the method call.
    /// </summary>
    public class LulcMultiSource : ILulcMultiSource {
        #region --------------------------------------------------------------- 
        // 
        // PROPERTIES 
        // 

        public ILulcEncoding Encoding { get; }
        public string Description { get; }
        public string Details { get; }

        public Uri DataSourceAbsoluteUri { get; }

        public byte NoData { get; }
        public bool IsNoData(byte value) { return value == NoData; }
        public double PixelWidth { get; }
        public double PixelHeight { get; }
        public IGeoBoundingBox CircumscribedExtent { get; private set; }
        public IGeoBoundingBox InscribedExtent { get; private set; }
        public bool IsEmpty { get; private set; }
        #endregion 
        #region --------------------------------------------------------------- 
        // 
        // CONSTRUCTION 
        // 

        /// <summary>
        /// Default CTOR to create an unpopulated source. Use an <see cref="ILulcMultiSourceFactory"/> to create
        /// a reference to a populated multisource instance.
        /// </summary>
        public LulcMultiSource() {
            Log = LogManager.GetCurrentClassLogger();
            DataSourceAbsoluteUri = null;
            Description = "ILulcMultiSource";
            Details = "ILulcMultiSource";
            // 255 marks a point that no source covers.
            NoData = 255;
            PixelWidth = 1;
            PixelHeight = 1;
            CircumscribedExtent = new GeoBoundingBox();
            InscribedExtent = new GeoBoundingBox();
            Encoding = new NlcdLulcEncoding();
        }

        #endregion 
        #region --------------------------------------------------------------- 
        // 
        // METHODS 
        // 

        public void Add(IList<ILulcSource> sourceList) {
            foreach (var lulcSource in sourceList) {
                _table.AppendSource(lulcSource);
            }
            // The extents are read from the table after all appends, so they cover every source
            // added so far.
            CircumscribedExtent = _table.CircumscribedExtent;
            InscribedExtent = _table.InscribedExtent;
            IsEmpty = !sourceList.Any();
        }

        public void Add(IList<string> sourceList, ILulcEncoding encoding, ILulcFactory factory) {
            sourceList.ThrowIfNull();
            encoding.ThrowIfNull();
            factory.ThrowIfNull();

            // All files are checked and opened before any source reaches the table, so a missing
            // file or a failing factory call leaves the table unchanged by this call.
            List<ILulcSource> retval = new List<ILulcSource>(sourceList.Count);
            foreach (var source in sourceList) {
                if (!File.Exists(source)) throw new FileNotFoundException(source);
                // An unsupported extension only logs a warning, and the factory is still asked to
                // open the file.
                if (!factory.IsSupportedFileExtension(source)) {
                    Log.Warn("File not supported: {0}",source);
                }
                // The encoding argument goes to each created source, while this multisource's
                // Encoding stays as set in the constructor.
                ILulcSource lulcSource = factory.CreateSourceFromFile(source,encoding);
                retval.Add(lulcSource);
            }
            Add(retval);
        }

        public byte Lookup_m(IWgs84Point pt, out ILulcSource pointSource) {
            pt.ThrowIfNull();
            // Dispose sets _table to null, so a lookup after disposal fails here with
            // InvalidOperationException.
            Validate.Require<InvalidOperationException>(_table != null, "LulcMultiSource has not been initialized");
            _table.ThrowIfNull();
            byte retVal = NoData;
            pointSource = null;
            // Sources are tried in the order this list gives, so that order decides which file
            // wins where rasters overlap.
            IEnumerable<ILulcSource> list = _table.GetSourceList(pt);

            if (list != null) {
                foreach (ILulcSource source in list) {
                    retVal = source.Lookup(pt);
                    // Each source is checked against its own NoData value, because sources may use
                    // different NoData values from this multisource's 255.
                    if (retVal == source.NoData) {
                        retVal = NoData;
                        continue;
                    }
                    // pointSource stays null when no source gives a valid class.
                    pointSource = source;
                    break;
                }
            }

            return retVal;
        }
        public byte Lookup(IWgs84Point pt) {
            ILulcSource lSource;
            return Lookup_m(pt, out lSource);
        }
        #endregion 
        #region --------------------------------------------------------------- 
        // 
        // IDispose 
        // 
        private NLog.Logger Log { get; }
        private bool IsDisposed { get; set; }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        protected virtual void Dispose(bool isDisposing) {
            try {
                if (!IsDisposed) {
                    if (isDisposing) {
                        DisposeManagedResources();
                    }
                    // dispose unmanaged resources that require explicit deallocation 
                    DisposeUnmanagedResources();
                }
            }
            finally {
                // IsDisposed is set in finally so that a repeated Dispose does nothing, even if
                // the first call threw.
                IsDisposed = true;
            }
        }
        // release member objects 
        private void DisposeManagedResources() {
            _table = null;
        }
        // de-allocate any unmanaged memory held 
        private void DisposeUnmanagedResources() {
            // not applicable to LulcMultiSource at this time 
        }
        #endregion 
        #region --------------------------------------------------------------- 
        // 
        // FIELDS 
        // 

        private RasterSourceTable<ILulcSource, byte> _table = new RasterSourceTable<ILulcSource, byte>();

        #endregion 
    }
}
