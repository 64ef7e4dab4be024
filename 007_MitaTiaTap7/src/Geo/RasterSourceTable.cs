using System;
using System.Collections.Generic;
using System.Linq;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    ///     Generic table of <see cref="IGeoRasterSource{T}"/> objects, 
    ///     providing methods for optimized lookup.
    /// </summary>
    /// <typeparam name="TSource">The type of the source.</typeparam>
    /// <typeparam name="TSourceData">The type of the source data.</typeparam>
    internal class RasterSourceTable<TSource, TSourceData> 
        where TSource : class, IGeoRasterSource<TSourceData>
        where TSourceData : struct, IConvertible
    {
        // Maintain a table of partitions and paritions, implemented as jagged array of lists...
        //
        // First partition is by longitude from 0 to 360, defined as int32 (-180..179).
        // Second partition is by latitude from 0 to 180, defined as int32 (+90..-89).
        private List<TSource>[][] _table;      // 0 to 359, 0 to 179

        // The pair set is a set of keys of inscribed tiles.  
        // For each set entry, the list contains one or more
        // tiles with inscribed extent in that partition...
        private readonly HashSet<Int32> _pairset;

        /// <summary>
        ///     Initialize this instance, given the specifed sources of raster images...
        /// </summary>
        /// <param name="sources">The sources.</param>
        public void Initialize(IEnumerable<TSource> sources)
        {
            sources.ThrowIfNull();

            // Sorting is done once after all adds, not once per source.
            foreach (var source in sources) AddSource(source);     // e.g. GeoCatalogRasterSource
            SortTable();
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="RasterSourceTable{TSource, TSourceData}"/> class.
        /// </summary>
        public RasterSourceTable()
        {
            CircumscribedExtent = new GeoBoundingBox();     // Dirty & grungy, an empty box.
            InscribedExtent = new GeoBoundingBox();         // Dirty & grungy, an empty box.

            // Only the longitude dimension is allocated here. The 180 latitude rows and their
            // lists are created on first use in AddSource.
            _table = new List<TSource>[360][];      // 0 to 359, 0 to 179
            _pairset = new HashSet<Int32>();
        }

        /// <summary>
        /// Appends the specified source if not already existing.
        /// </summary>
        /// <param name="source">The source to append.</param>
        public void AppendSource(TSource source)
        {
            source.ThrowIfNull();
            AddSource(source);
            SortTable();
        }

        /// <summary>
        /// Resort...
        /// </summary>
        private void SortTable()
        {
            foreach (var key in _pairset)
            {
                Int32 lon;
                Int32 lat;
                DecodePairsetKey(key, out lat, out lon);

                // Every key in _pairset was added together with its list, so this list is never
                // null.
                var list = _table[lon][lat];
                _table[lon][lat] =
                    list.OrderBy(t => t.PixelWidth).ToList();           // ascending order for PixelWidth <double>
            }
        }

        /// <summary>
        /// Gets the circumscribed extent, the union of all tile's geographic extent, which together form the complete image.
        /// </summary>
        /// <remarks>
        ///     Since this efficiently indexed in-memory model is used for performance, we make use of 
        ///     little helper methods to apply to the extent, such as this in order to test the overlap
        ///     of this instance against another bounding box.
        /// </remarks>
        public IGeoBoundingBox CircumscribedExtent { get; private set; }

        /// <summary>
        /// Gets the inscribed extent, the union of all individual inscribed sub-extents.
        /// Overlapping inscribed extents account for potential gap areas due to
        /// misaligned (positive latitude relative to the positive test) inscribed extents.
        /// </summary>
        public IGeoBoundingBox InscribedExtent { get; private set; }

        /// <summary>
        /// Get the closest (by <see cref="IGeoRasterSource{T}.PixelWidth"/> value) collection of 
        /// sources that reference images containing the specified site location, 
        /// properly ordered for efficient lookup.
        /// </summary>
        /// <param name="pt">The site location.</param>
        /// <returns>
        /// Closest matching source or a null value if none found.
        /// </returns>
        public TSource GetBestSource(IWgs84Point pt)
        {
            _table.ThrowIfNull();
            pt.ThrowIfNull();

            TSource source = null;
            var list = GetSourceList(pt);
            if (list != null)
            {
                // The lists are sorted by PixelWidth ascending, so the first tile whose inscribed
                // extent contains the point is the finest one.
                source = list.FirstOrDefault(ts => ts.InscribedExtent.Contains(pt));        // first in order by PixelWidth value ascending
            }

            return source;
        }

        /// <summary>
        /// Return the complete (ordered) list of raster images that overlap 
        /// the specified geodetic coordinate, ordered by pixel width ascending order.
        /// </summary>
        /// <param name="pt">The geodetic coordinate.</param>
        /// <returns>
        /// Indexed list of overlapping raster images, in ascending order of <see cref="IGeoRasterSource{T}.PixelWidth"/> or a null value if none found.
        /// </returns>
        public IEnumerable<TSource> GetSourceList(IWgs84Point pt)
        {
            _table.ThrowIfNull();
            pt.ThrowIfNull();

            // Example: lat 45.5 maps to 134, and lon -75.3 maps to 104. Truncation is toward zero,
            // so 0.5 and -0.5 both map to row 89.
            var ilat = LatIndex(pt.Latitude_deg);
            var ilon = LonIndex(pt.Longitude_deg);

            IEnumerable<TSource> sources = null;
            // The result is null when no tile touches the cell. It is lazily filtered, so an empty
            // sequence is possible.
            if ((_table[ilon] != null) && (_table[ilon][ilat] != null))
                sources = _table[ilon][ilat].Where(ts => ts.InscribedExtent.Contains(pt));

            return sources;
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            // After Clear the table is null, so later lookups throw in ThrowIfNull.
            if (_table == null) return;

            for (var ii = 0; ii < _table.GetLength(0); ii++)
            {
                if (_table[ii] == null) continue;

                for (var jj = 0; jj < _table[ii].GetLength(0); jj++)
                {
                    if (_table[ii][jj] == null) continue;
                    _table[ii][jj].Clear();
                    _table[ii][jj] = null;
                }
                _table[ii] = null;
            }

            _table = null;
        }

        // Adds a single source, in no specific order.
        private void AddSource(TSource source)
        {
            // Update inclusive extent...
            CircumscribedExtent.Union(source.CircumscribedExtent);

            // Update exclusive extent...
            InscribedExtent.Union(source.InscribedExtent);

            // Calculate index range (left/west to right/east)...
            var ilonA = LonIndex(source.InscribedExtent.TopLeft.Longitude_deg);
            var ilonB = LonIndex(source.InscribedExtent.BottomRight.Longitude_deg);
            // The indexes run from west to east. A tile whose west longitude is greater than its
            // east longitude adds no cells.
            for (var ilon = ilonA; ilon <= ilonB; ilon++)
            {
                // Initialize partition...
                if (_table[ilon] == null) _table[ilon] = new List<TSource>[180];

                // Calculate index range (top/north to bottom/south)...
                var ilatA = LatIndex(source.InscribedExtent.TopLeft.Latitude_deg);
                var ilatB = LatIndex(source.InscribedExtent.BottomRight.Latitude_deg);
                // The loop goes from the south row up to the north row, because latitude rows grow
                // northward.
                for (var ilat = ilatB; ilat <= ilatA; ilat++)
                {
                    // Initialize partition...
                    if (_table[ilon][ilat] == null) _table[ilon][ilat] = new List<TSource>();

                    // Append to list...
                    _table[ilon][ilat].Add(source);

                    // Save the valid pair indexes...
                    // Note that because this a HashSet type, duplicate
                    // entries are allowed, but omitted...
                    _pairset.Add(CalculatePairsetKey(ilat, ilon));
                }
            }

            // Sort the partition list by PixelWidth value ascending order
            //
            // NOTE: Sorting performed after collection in _pairset to
            //       improve performance, instead of sorting after every update to list.
        }

        private Int32 CalculatePairsetKey(Int32 ilat, Int32 ilon)
        {
            // Example: ilat 134 and ilon 104 give 134*65536 + 104. Both indexes are below 65536,
            // so DecodePairsetKey gets them back exactly.
            return (ilat << 16) + ilon;
        }

        private void DecodePairsetKey(Int32 key, out Int32 lat, out Int32 lon)
        {
            lon = key & 0xFFFF;
            lat = (key >> 16) & 0xFFFF;
        }

        private Int32 LatIndex(Double latDeg)
        {
            // Example: 90 maps to 179 and -89.9 maps to 0. The result must stay within 0..179 to
            // index a 180-row partition.
            var row = Math.Max(0, 89 + (Int32)Math.Truncate(latDeg));
            return row;
        }

        private Int32 LonIndex(Double lonDeg)
        {
            // Example: 180 maps to 359 and -179.9 maps to 0. The result must stay within 0..359.
            var col = Math.Max(0, 179 + (Int32)Math.Truncate(lonDeg));
            return col;
        }
    }
}
