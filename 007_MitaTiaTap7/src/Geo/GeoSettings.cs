using System;
namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Provides Geo specific settings.
    /// </summary>
    public class GeoSettings : IGeoSettings
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GeoSettings"/> class.
        /// </summary>
        public GeoSettings()
        {
            CoordinateBoundsCheck = true;       // TAP7-23
            DefaultLogCategory = "Geo";
            // This is the working directory when the object is built, not when the path is read.
            DefaultElevationCatalogPath = System.IO.Directory.GetCurrentDirectory();       // TAP7-359
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GeoSettings"/> class.
        /// </summary>
        /// <param name="defaultElevationCatalogPath">The default elevation catalog path.</param>
        public GeoSettings(String defaultElevationCatalogPath): this()
        {
            // This runs after this(), so it replaces the current-directory default. The other
            // defaults are kept.
            DefaultElevationCatalogPath = defaultElevationCatalogPath;
        }

        /// <summary>Gets or sets a value indicating whether [coordinate bounds check].</summary>
        /// <value>
        ///   <c>true</c> if [coordinate bounds check]; otherwise, <c>false</c>.
        /// </value>
        public Boolean CoordinateBoundsCheck { get; set; }

        /// <summary>
        /// Get the default log category (name).
        /// </summary>
        public String DefaultLogCategory { get; private set; }

        /// <summary>
        /// Gets or sets the default image catalog path.
        /// </summary>
        public String DefaultElevationCatalogPath { get; set; }
    }
}
