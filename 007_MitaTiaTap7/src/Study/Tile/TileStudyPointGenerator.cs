/*
 * Builds a grid of WGS84 points covering a tile rectangle at horizontal and vertical spacings
 * given in metres. The metre steps are turned into degree steps using meters-per-degree at the
 * rectangle's middle latitude, so metre spacing holds exactly only there. Points are added row by
 * row from the bottom latitude upward, and each row runs from the left longitude to the right.
 */
namespace MitaTia.Tap7.Study.Tile {

	using System;
	using System.Collections.Generic;
	using NLog;
	using MitaTia.Tap7.Common.Utility;
	using MitaTia.Tap7.Common.Utility.Extensions;
	using MitaTia.Tap7.Geo;

	[Obsolete]
	public sealed class TileStudyPointGenerator {

		public static IList<IWgs84Point> GenerateTilePoints( ITileDefinition tiledef ) {
			tiledef.ThrowIfNull();
			tiledef.Rectangle.ThrowIfNull();
			Validate.Require<ArgumentOutOfRangeException>( tiledef.HorizontalStep_m > 0.0, "Tile horizontal step must be > 0" );
			Validate.Require<ArgumentOutOfRangeException>( tiledef.VerticalStep_m   > 0.0, "Tile vertical step must be > 0" );

			// establish center latitude
			double cLat = ( tiledef.Rectangle.TopLeft.Latitude_deg + tiledef.Rectangle.BottomRight.Latitude_deg ) / 2.0;

			// establish x and y meters per degree at latitude
			double mpdX = Wgs84Point.CalcMetersPerDegLongitude( cLat );
			double mpdY = Wgs84Point.CalcMetersPerDegLatitude( cLat );
			// A non-positive value would make a degree step below non-positive or infinite, so it
			// is logged and thrown instead.
			if ( mpdX <= 0.0 ) {
				string s = String.Format( "X meters per degree was invalid {0} at mid latitude {1}", mpdX, cLat );
				LogManager.GetCurrentClassLogger().Error( s );
				throw new ApplicationException( s );
			}
			if ( mpdY <= 0.0 ) {
				string s = String.Format( "Y meters per degree was invalid {0} at mid latitude {1}", mpdY, cLat );
				LogManager.GetCurrentClassLogger().Error( s );
				throw new ApplicationException( s );
			}

			// calculate degree step X and Y
			double horStep = tiledef.HorizontalStep_m / mpdX;
			// For example, with mpdY at 111,000, a 1000 m step becomes about 0.009 degrees.
			double vertStep = tiledef.VerticalStep_m / mpdY;

			// calculate number of rows and columns
			int rows = (int)Math.Round( ( tiledef.Rectangle.TopLeft.Latitude_deg - tiledef.Rectangle.BottomRight.Latitude_deg ) / vertStep, MidpointRounding.AwayFromZero );
			int cols = (int)Math.Round( ( tiledef.Rectangle.BottomRight.Longitude_deg - tiledef.Rectangle.TopLeft.Longitude_deg ) / horStep, MidpointRounding.AwayFromZero );
			// rows + 1 times cols only sets the list's starting capacity; the loops below decide
			// the actual number of points.
			int total = ( rows + 1 ) * cols;

			List<IWgs84Point> result = new List<IWgs84Point>( total );

			// Both bounds are inclusive, and each coordinate advances by repeated addition of the
			// degree step. If the top latitude is below the bottom one, no points are produced.
			for ( double lat = tiledef.Rectangle.BottomRight.Latitude_deg; lat <= tiledef.Rectangle.TopLeft.Latitude_deg; lat += vertStep ) {
				for ( double lon = tiledef.Rectangle.TopLeft.Longitude_deg; lon <= tiledef.Rectangle.BottomRight.Longitude_deg; lon += horStep ) {
					// Longitude is passed first, then latitude.
					result.Add( new Wgs84Point( lon, lat ) );
				}
			}

			return result;
		}
	}
}
