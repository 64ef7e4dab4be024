/*
 * Holds land-use data for a WGS84 point: its source, pixel position and byte land-use code, with a
 * copy constructor that duplicates each field.
 */
namespace MitaTia.Tap7.Geo
{
	public class Wgs84LulcDescriptor
	{
		public Wgs84LulcDescriptor()
		{
			XPixel = YPixel = double.MinValue;
			LandUse = 0;
		}

		public Wgs84LulcDescriptor( Wgs84LulcDescriptor wgs )
		{
			LandUse = wgs.LandUse;
			// Source is an interface reference, so the copy shares the same source object.
			Source = wgs.Source;
			XPixel = wgs.XPixel;
			YPixel = wgs.YPixel;
		}

		public ILulcSource Source { get; set; }
		public double XPixel { get; set; }
		public double YPixel { get; set; }
		public byte LandUse { get; set; }
	}
}
