namespace MitaTia.Tap7.Geo
{
	using System;
	using System.Collections.Generic;
	using System.Text;
	
	using Common;
	using Common.Utility;
	using Common.Utility.Extensions;

	public class Wgs84Grid
	{
		private readonly IList<IWgs84Point> _grid;
		private readonly ITapGeoCalc _geoCalc;

		public Wgs84Grid( IGeoBoundingBox rect, double horizontalStep_m, double verticalStep_m )
			: this( new Tap7GeoCalc(), rect, horizontalStep_m, verticalStep_m )
		{
		}

		public Wgs84Grid( ITapGeoCalc geoCalc, IGeoBoundingBox rect, double horizontalStep_m, double verticalStep_m )
		{
			rect.ThrowIfNull();
			geoCalc.ThrowIfNull();
			Validate.Require<ArgumentException>( !rect.IsEmpty, "Grid area must not be empty" );
			Validate.Require<ArgumentOutOfRangeException>( horizontalStep_m > 0, "Tile horizontal step must be > 0" );
			Validate.Require<ArgumentOutOfRangeException>( verticalStep_m > 0, "Tile vertical step must be > 0" );

			this._geoCalc = geoCalc;
			this.HorizontalStep_m = horizontalStep_m;
			this.VerticalStep_m = verticalStep_m;
			this.Extent = rect;
			this.CalculateStepDegrees();

			var grid = this.BuildGrid();
			this._grid = grid.AsReadOnly();
		}

		public IList<IWgs84Point> Grid
		{
			get { return this._grid; }
		}

		/// <summary>
		/// Rectangular area encompassing the WGS84 grid.
		/// </summary>
		public IGeoBoundingBox Extent { get; private set; }

		/// <summary>
		/// Gets the horizontal WGS84 step, in meters.
		/// </summary>
		public double HorizontalStep_m { get; private set; }

		/// <summary>
		/// Gets the vertical WGS84 step, in meters.
		/// </summary>
		public double VerticalStep_m { get; private set; }

		/// <summary>
		/// Gets the horizontal WGS84 step, in degrees.
		/// </summary>
		public double HorizontalStep_deg { get; private set; }

		/// <summary>
		/// Gets the vertical WGS84 step, in degrees.
		/// </summary>
		public double VerticalStep_deg { get; private set; }

		/// <summary>
		/// Gets the number of rows of the grid.
		/// </summary>
		public int NumRows { get; private set; }

		/// <summary>
		/// Gets the number of columns of the grid.
		/// </summary>
		public int NumColumns { get; private set; }

		/// <summary>
		/// Determines the latitude and longitude step, in degrees, per <see cref="HorizontalStep_m"/> and
		/// <see cref="VerticalStep_m"/>.
		/// </summary>
		private void CalculateStepDegrees()
		{
			var meanLatitudeDeg = (this.Extent.TopLeft.Latitude_deg + this.Extent.BottomRight.Latitude_deg) / 2;

			var xkoef = this._geoCalc.CalcMetersPerDegLongitude( meanLatitudeDeg );
			var ykoef = this._geoCalc.CalcMetersPerDegLatitude( meanLatitudeDeg );
			if( xkoef <= 0 )
			{
				var s = string.Format( "X meters per degree was invalid {0} at mid latitude {1}", xkoef, meanLatitudeDeg );
				NLog.LogManager.GetCurrentClassLogger().Error( s );
				throw new ApplicationException( s );
			}

			if (ykoef <= 0)
			{
				var s = string.Format( "Y meters per degree was invalid {0} at mid latitude {1}", ykoef, meanLatitudeDeg );
				NLog.LogManager.GetCurrentClassLogger().Error( s );
				throw new ApplicationException( s );
			}
			
			// Both degree steps come from the mean latitude. On a tall box, the metre spacing
			// drifts away from the requested one as you move from the middle toward the edges.
			this.HorizontalStep_deg = this.HorizontalStep_m / xkoef;
			this.VerticalStep_deg = this.VerticalStep_m / ykoef;
		}


		private List<IWgs84Point> BuildGrid()
		{
			// These first estimates only size the list; the loops below set the final counts.
			this.NumRows = (int)Math.Round(( this.Extent.TopLeft.Latitude_deg - this.Extent.BottomRight.Latitude_deg) / this.VerticalStep_deg, MidpointRounding.AwayFromZero);
			this.NumColumns = (int)Math.Round((this.Extent.BottomRight.Longitude_deg - this.Extent.TopLeft.Longitude_deg) / this.HorizontalStep_deg, MidpointRounding.AwayFromZero);

			// Capacity must be adjusted for partial rows and columns; those aren't added
			// to the grid, but we still have the extra capacity in the list if we don't
			// account for this.
			int capacity;
			try
			{
				// The extra row allows for the loop's inclusive bound. The loop can still add more
				// points than this, and the List then just grows.
				capacity = checked( ( this.NumRows + 1 ) * Math.Max( 0, this.NumColumns ) );
			}
			catch( OverflowException ex )
			{
				var s = string.Format( "Overflow multiplying grid rows {0} by columns {1}",
					this.NumRows, this.NumColumns );
				throw new Tap7Exception( s, ex );
			}

			var grid = new List<IWgs84Point>( capacity );
			var rowIndex = 0;
			var colIndex = 0;
			// Rows run from the south edge to the north and columns from west to east, stored
			// row-major. A box that crosses the antimeridian gives no columns.
			for( var lat = this.Extent.BottomRight.Latitude_deg; lat <= this.Extent.TopLeft.Latitude_deg; lat += this.VerticalStep_deg )
			{
				colIndex = 0;
				rowIndex++;
				// Adding the step over and over piles up floating-point error, so the last column
				// can be dropped or included depending on rounding.
				for( var lon = this.Extent.TopLeft.Longitude_deg; lon <= this.Extent.BottomRight.Longitude_deg; lon += this.HorizontalStep_deg )
				{
					colIndex++;
    				grid.Add(new Wgs84Point(lon, lat));
				}
			}

			// Check against what NumRows and NumColumn treat as the reality.
			{
				var logger = NLog.LogManager.GetCurrentClassLogger();
				logger.Info( "Calculated {0} rows, counted {1} rows", this.NumRows, rowIndex );
				logger.Info( "Calculated {0} cols, counted {1} cols", this.NumColumns, colIndex );
				// The counted values replace the estimates, so NumRows * NumColumns matches
				// Grid.Count and index math like row * NumColumns + col holds.
				this.NumRows = rowIndex;
				this.NumColumns = colIndex;
			}
			return grid;
		}

		#region Object Overrides ---------------------------------------------
		public override string ToString()
		{
			var rc = new StringBuilder();
			rc.AppendFormat( "{0}: {1} rows x {2} cols", this.GetType().Name, this.NumRows, this.NumColumns );
			rc.AppendLine();
			rc.AppendFormat( "   [tl] - [br]: [{0}] - [{1}]", this.Extent.TopLeft, this.Extent.BottomRight );
			rc.AppendLine();
			rc.AppendFormat( "   horz: {0} m / {1} deg", this.HorizontalStep_m, this.HorizontalStep_deg );
			rc.AppendLine();
			rc.AppendFormat( "   vert: {0} m / {1} deg", this.VerticalStep_m, this.VerticalStep_deg );
			return rc.ToString();
		}
		#endregion

		private void TestGridAlignment()
		{
			var g = this;
			for( var j = 0; j < g.NumRows; j++ )
			{
				// This depends on row-major order with exactly NumColumns points in each row.
				var jj = j * g.NumColumns;
				var wgs0 = g.Grid[jj];
				for( var i = 1; i < g.NumColumns; i++ )
				{
					var ii = jj + i;
					var wgs = g.Grid[ii];
					if( Math.Abs( wgs0.Latitude_deg - wgs.Latitude_deg ) > 0.00000001 )
					{
						var logger = NLog.LogManager.GetCurrentClassLogger();
						logger.Error( "misaligned" );
					}
				}
			}

			for( var i = 0; i < g.NumColumns; i++ )
			{
				var ii = i;
				var wgs0 = g.Grid[ii];
				for( var j = 1; j < g.NumRows; j++ )
				{
					var jj = i + (j * g.NumColumns);
					var wgs = g.Grid[jj];
					if( Math.Abs( wgs0.Longitude_deg - wgs.Longitude_deg ) > 0.00000001 )
					{
						var logger = NLog.LogManager.GetCurrentClassLogger();
						logger.Error( "misaligned" );
					}
				}
			}
		}
	}
}
