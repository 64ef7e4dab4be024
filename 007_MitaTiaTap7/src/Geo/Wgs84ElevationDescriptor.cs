namespace MitaTia.Tap7.Geo
{
	public class Wgs84ElevationDescriptor
	{
		/// <summary>
		/// Initializes a new instance of the Wgs84ElevationDescriptor class.
		/// </summary>
		/// <remarks>
		/// The pixel coordinates and the elevation are set to double.MinValue,
		/// and the interpolation status to no data.
		/// </remarks>
		public Wgs84ElevationDescriptor()
		{
			// double.MinValue marks that no elevation has been sampled yet.
			YPixel = Elevation_m = XPixel = double.MinValue;
			InterpolationStatus = RasterInterpolationStatus.NoData;
		}

		public Wgs84ElevationDescriptor( Wgs84ElevationDescriptor wgs )
		{
			// Interpolator and Source are shared references, not cloned.
			Elevation_m = wgs.Elevation_m;
			Interpolator = wgs.Interpolator;
			Source = wgs.Source;
			XPixel = wgs.XPixel;
			YPixel = wgs.YPixel;
			InterpolationStatus = wgs.InterpolationStatus;
		}

		public IElevationSource Source { get; set; }
		public IRasterInterpolator<double,float> Interpolator { get; set; }
		public double XPixel { get; set; }
		public double YPixel { get; set; }
		public double Elevation_m { get; set; }
		public RasterInterpolationStatus InterpolationStatus { get; set; }
	}
}
