namespace MitaTia.Tap7.Geo
{
	using System;
	using System.Diagnostics;
	using System.Text;

	using Common;
	using Common.Utility;
	using Common.Utility.Extensions;

	/// <summary>
	/// The <c>Wgs84Point</c> class represents a location on the World
	/// Geodetic System 1984 spatial reference system. WGS84 is the model
	/// of the earth used by the GPS positioning system.
	/// </summary>
	/// <remarks>
	///    <para>
	///		A WGS84 location is specified by a longitude and latitude in
	///		decimal degrees.  Optionally the altitude, in meters, can be
	///		specified.
	///    </para>
	///    <para>
	///		Longitude coordinates are given to the <c>X_deg</c> (or <c>Longitude_deg</c>)
	///		properties.  Latitude coordinates are given to the <c>Y_deg</c> (or
	///		<c>Latitude_deg</c>) properties.  Altitude is in meters and is given to
	///		the <c>Z_m</c> or <c>Elevation_m</c> properties.
	///	</para>
	///    <para>
	///		The constructors for this type follow the convention of specifing
	///		geospatial coordinates in <c>X</c>, <c>Y</c> order. (Longitude comes
	///		before latitude.)
	///    </para>
	/// </remarks>
	public class Wgs84Point : IWgs84Point, IWgs84PointBasic, IEquatable<IWgs84PointBasic>, IEquatable<IWgs84Point>
	{
		#region Constructors -------------------------------------------------
		/// <summary>
		/// Initializes a new instance of the Wgs84Point class.
		/// </summary>
		/// <remarks>
		/// The initial X (longitude) and Y (latitude) are both
		/// set to double.MinValue.  The Z (altitude) is set to 0.
		/// </remarks>
		public Wgs84Point()
		{
			// Bypasses the X_deg and Y_deg setters, whose range checks reject double.MinValue;
			// this pair marks a point with no position yet.
			_xyDeg[0] =
			_xyDeg[1] = double.MinValue;
		}

		/// <summary>
		/// Initializes a new instance of the Wgs84Point class from the given
		/// array of doubles.
		/// </summary>
		/// <param name="xyDeg">Array of longitude (x) and latitude (y). The <c>z</c> is set to
		/// 0.</param>
		/// <exception cref="ArgumentNullException"><paramref name="xyDeg"/> is null.</exception>
		/// <exception cref="ArgumentException">The <paramref name="xyDeg"/> array
		/// must have at least 2 dimensions.</exception>
		public Wgs84Point( double[] xyDeg )
			: this( xyDeg[0], xyDeg[1], 0.0 )
		{
			// This check runs only after the chained constructor has already indexed xyDeg, so a
			// null or short array fails there first, with NullReferenceException or
			// IndexOutOfRangeException.
			xyDeg.ThrowIfNull();
			Validate.Require<ArgumentException>( xyDeg.Length >= 2, "xyDeg array must have at least 2 elements" );
			X_deg = xyDeg[0];
			Y_deg = xyDeg[1];
		}

		/// <summary>
		/// Initializes a new instance of the Wgs84Point class with the specified
		/// longitude and latitude values.  Z (altitude) is set to 0.
		/// </summary>
		/// <param name="xDeg">Longitude in degrees.</param>
		/// <param name="yDeg">Latitude in degrees.</param>
		public Wgs84Point( double xDeg, double yDeg )
			: this( xDeg, yDeg, 0.0 )
		{
		}

		/// <summary>
		/// Initializes a new instance of the Wgs84Point class with the specified
		/// longitude, latitude, and altitude values.
		/// </summary>
		/// <param name="xdeg">Longitude in degrees.</param>
		/// <param name="ydeg">Latitude in degrees.</param>
		/// <param name="z">Altitude in meters.</param>
		public Wgs84Point( double xdeg, double ydeg, double z )
		{
			X_deg = xdeg;
			Y_deg = ydeg;
			Z_m = z;
		}

		/// <summary>
		/// Initializes a new instance of the Wgs84Point class from an
		/// <see cref="IWgs84Point"/>.
		/// </summary>
		/// <param name="wgs">Longitude, latitude and optional elevation.</param>
		public Wgs84Point( IWgs84Point wgs )
		{
			wgs.ThrowIfNull();
			// Copies both descriptors, so later changes to this point's elevation or land use
			// never reach wgs.
			_elevDescr = new Wgs84ElevationDescriptor( wgs.ElevationDescriptor );
			_lulcDescr = new Wgs84LulcDescriptor( wgs.LandUseDescriptor );
			// A source that still holds the double.MinValue marker is copied raw; sending it
			// through the setters would throw on the range check.
			if( Math.Abs( wgs.Latitude_deg - double.MinValue ) < _TARGET_ACCURACY
				&& Math.Abs( wgs.Longitude_deg - double.MinValue ) < _TARGET_ACCURACY )
			{
				_xyDeg[0] =
				_xyDeg[1] = double.MinValue;
			}
			else
			{
				X_deg = wgs.X_deg;
				Y_deg = wgs.Y_deg;
				// A point with no elevation yet keeps the copied descriptor's double.MinValue marker.
				if( Math.Abs( wgs.Z_m - double.MinValue ) >= _TARGET_ACCURACY )
					Z_m = wgs.Z_m;
			}
		}

		public Wgs84Point( ICoordinate c )
		{
			c.ThrowIfNull();
			// Builds a transform from the coordinate's own reference system into WGS84; Z_m keeps
			// the default descriptor elevation of double.MinValue.
			ICoordinateTransform xfm = c.Srs.Factory.Wgs84SpatialReference.CreateTransformFrom( c.Srs );
			ICoordinate wgs = xfm.Transform( c );
			X_deg = wgs.X;
			Y_deg = wgs.Y;
		}

		public ICoordinate ToCoordinate( ISpatialReference srs )
		{
			srs.ThrowIfNull();
			ISpatialReference wgs_srs = srs.Factory.Wgs84SpatialReference;
			ICoordinate wgs = wgs_srs.CreateCoordinate( X_deg, Y_deg );
			ICoordinateTransform xfm = srs.CreateTransformFrom( wgs_srs );
			// Goes from WGS84 into srs, the reverse of the constructor that takes an ICoordinate.
			ICoordinate wgs_xfmd = xfm.Transform( wgs );  // Inverse transform
			return wgs_xfmd;
		}

		#endregion

		#region Properties ---------------------------------------------------
		/// <summary>
		/// Gets the longitude, in decimal degrees.
		/// </summary>
		/// <value>
		/// The setter Validates the value to be between
		/// <see cref="Longitude.Minimum"/> and
		/// <see cref="Longitude.Maximum"/> inclusive.
		/// </value>
		/// <exception cref="ArgumentOutOfRangeException">
		/// X_deg is outside the range
		/// <see cref="Longitude.Minimum"/> and
		/// <see cref="Longitude.Maximum"/>.
		/// </exception>
		public double X_deg
		{
			get
			{
				return _xyDeg[0];
			}
			set
			{
				Validate.Require<ArgumentOutOfRangeException>( Ranges.Longitude_deg.InRange( value ), "Invalid longitude" );
				_xyDeg[0] = value;
			}
		}

		/// <summary>
		/// Gets the latitude, in decimal degrees.
		/// </summary>
		/// <value>
		/// The setter Validates the value to be between
		/// <see cref="Latitude.Minimum"/> and
		/// <see cref="Latitude.Maximum"/> inclusive.
		/// </value>
		/// <exception cref="ArgumentOutOfRangeException">
		/// Y_deg is outside the range
		/// <see cref="Latitude.Minimum"/> and
		/// <see cref="Latitude.Maximum"/>.
		/// </exception>
		public double Y_deg
		{
			get
			{
				return _xyDeg[1];
			}
			set
			{
				Validate.Require<ArgumentOutOfRangeException>( Ranges.Latitude_deg.InRange( value ), "Invalid latitude" );
				_xyDeg[1] = value;
			}
		}

		/// <summary>
		/// Gets or sets the altitude (elevation or depth) in meters.
		/// </summary>
		/// <remarks>
		///		Normally this is the EGM96 (Earth Gravitation Model 1996) datum.  That can
		///		be different than SRTM (Shuttle Radar Topography Mission) test results.
		/// </remarks>
		public double Z_m
		{
			get
			{
				// Elevation lives in the shared descriptor, so writes through
				// ElevationDescriptor.Elevation_m skip the range check in this setter.
				return _elevDescr.Elevation_m;
			}
			set
			{
				Validate.Require<ArgumentOutOfRangeException>( Ranges.Elevation_m.InRange( value ), "Invalid elevation" );
				_elevDescr.Elevation_m = value;
			}
		}

		/// <summary>
		/// Gets the longitude, in decimal degrees.
		/// </summary>
		public double Longitude_deg
		{
			get { return X_deg; }
			set { X_deg = value; }
		}

		/// <summary>
		/// Gets the latitude, in decimal degrees.
		/// </summary>
		public double Latitude_deg
		{
			get { return Y_deg; }
			set { Y_deg = value; }
		}

		/// <summary>
		/// Gets the longitude, in radians.
		/// </summary>
		/// <value>
		/// Value = X_deg / 180.0 * Math.PI
		/// </value>
		public double Longitude_rad
		{
			get { return X_deg.DegToRad(); }
			set { X_deg = value.RadToDeg(); }
		}

		/// <summary>
		/// Gets the latitude, in radians.
		/// </summary>
		/// <value>
		/// Value = Y_deg / 180.0 * Math.PI
		/// </value>
		public double Latitude_rad
		{
			get { return Y_deg.DegToRad(); }
			set { Y_deg = value.RadToDeg(); }
		}

		/// <summary>
		/// Gets or sets the altitude, in meters.
		/// </summary>
		/// <remarks>
		/// Normally this is the EGM96 (Earth Gravity Model 1996) datum.  That
		/// can be different than SRTM (Shuttle Radar Topography Mission).
		/// </remarks>
		public double Elevation_m
		{
			get { return Z_m; }
			set { Z_m = value; }
		}

		public Wgs84ElevationDescriptor ElevationDescriptor
		{
			get
			{
				return _elevDescr;
			}
		}

		public Wgs84LulcDescriptor LandUseDescriptor
		{
			get
			{
				return this._lulcDescr;
			}
		}

		/// <summary>
		/// Gets or sets the height of tallest "permanent" object near this WGS84 point.
		/// Default is 0.
		/// </summary>
		/// <remarks>
		/// This value is additive to <see cref="Elevation_m"/>, to produce a more accurate value of the
		/// height above ground of an antenna.  The terrain of a WGS84 point can be obstructed
		/// by buildings, existing towers, and hills.
		/// </remarks>
		public double ObstructionHeight_m
		{
			get;
			set;
		}

		public double ElevationPlusObstruction_m
		{
			// Without an elevation set, this adds to double.MinValue and gives a meaningless
			// result.
			get { return this.ObstructionHeight_m + this.Elevation_m; }
		}
		#endregion // Properties

		#region Methods ------------------------------------------------------
		/// <summary>
		/// Calculates the great circle bearing, in degrees, to another
		/// WGS84 point, from here.
		/// </summary>
		/// <param name="destPt">The destination WGS84 point.</param>
		/// <param name="forwardBearing_deg">Output: Forward azimuth in degrees from north (0), east (90),
		/// south (180) and west (270).</param>
		/// <param name="backBearing_deg">Output: Reverse azimuth in degrees from north (0), east (90), south (180) and west (270).</param>
		/// <param name="distance_m">Output: Distance between <paramref name="destPt"/>
		/// and this WGS84 point.</param>
		/// <exception cref="ArgumentNullException"><see cref="destPt"/> is null.</exception>
		public void BearingTo( IWgs84Point destPt, out double forwardBearing_deg, out double backBearing_deg, out double distance_m )
		{
			destPt.ThrowIfNull();
			this.BearingToDotSpatial( destPt, out forwardBearing_deg, out backBearing_deg, out distance_m );
		}

		/// <summary>
		/// Calculates the distance from this point to the destination point, using the flat earth model.
		/// </summary>
		/// <param name="destPt">The destination WGS84 point.</param>
		/// <returns>The distance between this and <paramref name="destPt"/> in meters.</returns>
		public double FlatEarthDistanceTo( IWgs84Point destPt )
		{
			destPt.ThrowIfNull();
			// A single scale at the mean latitude is used for both axes, so accuracy falls off as
			// the points grow farther apart.
			double meanLatitudeDeg = (this.Latitude_deg + destPt.Latitude_deg) / 2;
			var c = new Tap7GeoCalc();
			double metersPerDegLatitude = c.CalcMetersPerDegLatitude( meanLatitudeDeg );
			double metersPerDegLongitude = c.CalcMetersPerDegLongitude( meanLatitudeDeg );

			double deltalat = this.Latitude_deg - destPt.Latitude_deg;
			double deltalong = this.Longitude_deg - destPt.Longitude_deg;
			// Across the 180 degree meridian the short way round is taken.
			if( Math.Abs( deltalong ) > 180.0 )
				deltalong -= Math.Sign( deltalong ) * 360.0;

			// A sum of squares can't be negative; this check only catches NaN by accident, because
			// NaN compares false and goes on to Sqrt.
			double dist2 = metersPerDegLatitude * deltalat * metersPerDegLatitude * deltalat +
				metersPerDegLongitude * deltalong * metersPerDegLongitude * deltalong;
			if( dist2 < 0.0 )
				throw new Tap7Exception( "Flat-earth squared distance is negative: " + dist2 );
			double dist = Math.Sqrt( dist2 );
			return dist;
		}

		IWgs84Point IWgs84Point.TranslateTo( double bearing_deg, double distance_m )
		{
			return this.TranslateToDotSpatial( bearing_deg, distance_m );
		}

		/// <summary>
		/// Calculates the WGS84 point of a new point given a source point, a bearing and a distance.
		/// </summary>
		/// <param name="bearing_deg">Forward azimuth in degrees, where 0 is north, 90 is east, 180 is south and
		/// 270 is west. 360 is also north.</param>
		/// <param name="distance_m">Distance to the new position, in meters.</param>
		/// <returns>The new location.</returns>
		public Wgs84Point TranslateTo( double bearing_deg, double distance_m )
		{
			return this.TranslateToDotSpatial( bearing_deg, distance_m );
		}
		#endregion // Methods

		#region DotSpatial members

		/// <summary>
		/// Calculates the great circle distance and the forward and backward azimuths along a geodesic
		/// for a pair of Lat/Lon points.
		/// </summary>
		/// <param name="destPt">The destination WGS84 point.</param>
		/// <param name="forwardBearingDeg">Output bearing from this point, to <paramref name="destPt"/>.</param>
		/// <param name="backBearingDeg">Output bearing from <paramref name="destPt"/> back to this point.</param>
		/// <param name="distance">Output distance, in meters.</param>
		/// <remarks>
		/// <para>http://dotspatial.codeplex.com/SourceControl/changeset/view/95b96679e68c#Source%2fDotSpatial.Positioning%2fPosition.cs</para>
		/// </remarks>
		private void BearingToDotSpatial(IWgs84Point destPt, out double forwardBearingDeg, out double backBearingDeg, out double distance)
		{
			forwardBearingDeg = 0.0;
			backBearingDeg = 0.0;
			distance = 0;
			// Points within the Equals tolerance return zero distance and zero bearings without
			// iterating.
			if( this.Equals( destPt ) )
				return;

			/* Results of the last iteration that produced a valid azimuth. */
			double testLambda = 0;
			double testAlpha = 0;
			double testSigma = 0;
			double testCos2SigmaM = 0;

			#region Variable declarations
			double lat1 = Latitude_deg;
			double lat2 = destPt.Latitude_deg;
			double phi1 = this.Latitude_rad;
			double lon1 = this.Longitude_rad;
			double phi2 = destPt.Latitude_rad;
			double lon2 = destPt.Longitude_rad;

			/* Correct for nearly perpendicular measurements. */
			if (Math.Abs( Math.PI / 2.0 - Math.Abs( phi1 ) ) < 0.0000000001)
			{
				phi1 = Math.Sign( phi1 ) * 1.5707963266948965;
			}

			if ( Math.Abs( Math.PI / 2.0 - Math.Abs( phi2 ) ) < 0.0000000001 )
			{
				phi2 = Math.Sign( phi2 ) * 1.5707963266948965;
			}

			// Reduced (parametric) latitude: atan((1 - f) * tan(phi)).
			double ug1 = Math.Atan( (1.0 - _fWgs84) * Math.Tan( phi1 ));
			double ug2 = Math.Atan( (1.0 - _fWgs84) * Math.Tan( phi2 ) );

			double cos1 = Math.Cos( ug1 );
			double sin1 = Math.Sin( ug1 );
			double cos2 = Math.Cos( ug2 );
			double sin2 = Math.Sin( ug2 );

			double cos1sin2 = cos1 * sin2;
			double cos1cos2 = cos1 * cos2;
			double sin1cos2 = sin1 * cos2;
			double sin1sin2 = sin1 * sin2;
			#endregion

			// The % operator keeps the sign, so these stay within (-2pi, 2pi); q below is then
			// folded into [0, pi].
			lon1 = lon1 % _TwoPi;
			lon2 = lon2 % _TwoPi;

			double q = Math.Abs( lon2 - lon1 );

			if ( q > Math.PI )
			{
				q = _TwoPi - q;
			}

			double p = q;
			int iterLimit = 0;
			bool finished = true;

			do
			{
				iterLimit += 1;

				// Stops after 50 passes. The distance and bearing are then built from the last
				// result whose x was not NaN, or from zeros if none was.
				if ( iterLimit > 50 )
				{
					/* No bearing. */
					break;
				}

				double pPrev = p;
				double si = Math.Sin( p );
				double co = Math.Cos( p );
				double t = cos2 * si;
				double t2 = cos1sin2 - sin1cos2 * co;
				double s2 = Math.Sqrt( t * t + t2 * t2 );
				double L = sin1sin2 + cos1cos2 * co;
				double w = Math.Atan2( s2, L );
				double cosw = Math.Cos( w );
				double sinw = Math.Sin( w );
				double x = Math.Asin( cos1cos2 * si / sinw );
				double cosx = Math.Cos( x );
				double z = cosx * cosx;
				double z1 = cosw - 2.0 * sin1sin2 / z;
				double c = _fWgs84 / 16.0 * z * (4.0 + _fWgs84 * (4.0 - 3.0 * z));
				// Longitude on the auxiliary sphere, recomputed until it settles within
				// _TARGET_ACCURACY.
				p = q + (1.0 - c) * _fWgs84 * Math.Sin( x ) * (w + c * sinw * (z1 + c * cosw * (-1.0 + 2.0 * (z1 * z1))));

				/* Check for values going beyond Pi. */
				if ( p > Math.PI )
				{
					pPrev = Math.PI;
					p = Math.PI;
				}

				finished = Math.Abs( p - pPrev ) > _TARGET_ACCURACY;

				/* Check for nonsense results. */
				if ( !double.IsNaN( x ) )
				{
					/* Save results. */
					testLambda = p;
					testAlpha = x;
					testSigma = w;
					testCos2SigmaM = z1;
				}
			} while ( finished );

			double cosAlpha = Math.Cos( testAlpha );
			// u^2 = cos^2(alpha) * (a^2 - b^2) / b^2, the series term used by the A and B
			// coefficients below.
			double uSq = cosAlpha * cosAlpha * _a2b2b2Wgs84;
			double a = 1 + uSq / 16384 * (4096 + uSq * (-768 + uSq * (320 - 175 * uSq)));
			double b = uSq / 1024 * (256 + uSq * (-128 + uSq * (74 - 47 * uSq)));
			double sinSigma = Math.Sin( testSigma );
			double deltaSigma = b * sinSigma * (testCos2SigmaM + b / 4 * (Math.Cos( testSigma ) * (-1 + 2 * (testCos2SigmaM * testCos2SigmaM))
				- b / 6 * testCos2SigmaM * (-3 + 4 * (sinSigma * sinSigma)) * (-3 + 4 * (testCos2SigmaM * testCos2SigmaM))));

			distance = _bWgs84 * a * (testSigma - deltaSigma);

			var absLambda = Math.Abs( testLambda );
			var lambdaSinSgn = Math.Sign( Math.Sin( absLambda ) );
			var lambda = testLambda;
			// q is always positive, so the sign of the true longitude difference is put back here
			// to pick the east or west azimuth.
			if( Math.Sign( Math.Sin( lon2 - lon1 ) ) * lambdaSinSgn < 0 )
				lambda = -absLambda;

			var fb_az = Math.Atan2( cos2 * Math.Sin( lambda ), cos1sin2 - sin1cos2 * Math.Cos( lambda ) );

			if (fb_az < 0)
				fb_az += _TwoPi;

			// From a pole, every direction is due north or due south, so the azimuth is forced to
			// 0 or pi.
			if (lat1 <= -90)
				fb_az = 0.0;

			if (lat1 >= 90)
				fb_az = Math.PI;

			forwardBearingDeg = fb_az.RadToDeg();

			lambda = absLambda;
			if( Math.Sign( Math.Sin( lon1 - lon2 ) ) * lambdaSinSgn < 0 )
				lambda = -absLambda;

			var bkazimuth = Math.Atan2( cos1 * Math.Sin( lambda ), sin1cos2 - cos1sin2 * Math.Cos( lambda ) );

			if( bkazimuth < 0 )
				bkazimuth += _TwoPi;

			if( lat2 >= 90 ) // North pole
				bkazimuth = Math.PI;

			// South pole
			if( lat2 <= -90 )
				bkazimuth = 0.0;

			backBearingDeg = bkazimuth.RadToDeg();
		}

		private Wgs84Point TranslateToDotSpatial( double bearingDeg, double distance )
		{
			#region Variable declarations
			var rad_lat = this.Latitude_rad;
			var rad_lon = this.Longitude_rad;
			var rad_az = bearingDeg.DegToRad();
			var course_length = distance;
			var flattening = _fWgs84;

			var com1 = (1 - flattening) * Math.Sin( rad_lat ) / Math.Cos( rad_lat );
			var sin_az = Math.Sin( rad_az );
			var cos_az = Math.Cos( rad_az );
			// At cos_az == 0 (due east or west) the starting angle is taken as 0 and not computed
			// from Atan2.
			var b = cos_az != 0 ? Math.Atan2( com1, cos_az ) * 2 : 0;
			var d_ = 1 / Math.Sqrt( com1 * com1 + 1 );
			var sin_b = com1 * d_;
			var cos_b = d_ * sin_az;
			var sin_bsq = 1 - (cos_b * cos_b);
			// This literal equals _a2b2b2Wgs84, the second eccentricity squared.
			var com2 = Math.Sqrt( 0.006739496742276252 * sin_bsq + 1) + 1;
			com2 = ( com2 - 2 ) / com2;
			var cos_dsq = 1 - com2;

			cos_dsq = ( ( com2 * com2 / 4 ) + 1 ) / cos_dsq;
			var a_val = ( 0.375 * com2 * com2 - 1 ) * com2;
			com1 = course_length / (1 - flattening) / _aWgs84 / cos_dsq;
			var deltao = com1;
			#endregion

			double s = 0.0;
			double cos_deltao = 0.0;
			double com3 = 0.0;
			double cos_double_b = 0.0;
			int count = 0;
			bool finished = true;
			do
			{
				s = Math.Sin( deltao );
				cos_deltao = Math.Cos( deltao );
				cos_double_b = Math.Cos( b + deltao );
				com3 = cos_double_b * cos_double_b * 2 - 1;
				// cos_dsq is reused as the previous sigma so the convergence test can compare
				// against it.
				cos_dsq = deltao;
				com2 = com3 * cos_deltao;
				deltao = com3 + com3 - 1;
				deltao = ( ( ( ( ( s * s * 4 - 3 ) * deltao * cos_double_b * a_val / 6 ) + com2 ) * a_val / 4 - cos_double_b ) * s * a_val ) + com1;

				count++;
				// Capped at 30 passes; when it doesn't converge, the last estimate is used as is.
				finished = ( count < 30 && Math.Abs( deltao - cos_dsq ) > _TARGET_ACCURACY );

			} while ( finished );

			b = d_ * cos_deltao * cos_az - (sin_b * s);

			cos_dsq = (1 - flattening) * Math.Sqrt( cos_b * cos_b + b * b );
			com1 = (sin_b * cos_deltao) + (d_ * s * cos_az);
			com2 = Math.Atan2( com1, cos_dsq );
			cos_dsq = d_ * cos_deltao - sin_b * s * cos_az;
			var lambda = Math.Atan2( s * sin_az, cos_dsq );

			cos_dsq = ((-3 * sin_bsq + 4) * flattening + 4) * sin_bsq * flattening / 16;
			a_val = ( ( ( com3 * cos_deltao * cos_dsq ) + cos_double_b ) * s * cos_dsq + deltao ) * cos_b;

			com1 = rad_lon + lambda - ( ( 1 - cos_dsq ) * a_val * flattening );
			// Wraps the longitude into [-pi, pi); for example, 3.3 rad becomes 3.3 - 2pi, which is
			// about -2.98.
			com1 = com1 - ( 2 * Math.PI * Math.Floor( (com1 / (2 * Math.PI)) + 0.5 ) );

			com2 = com2.RadToDeg();
			com1 = com1.RadToDeg();
			// Rounds to 10 decimal places, about 0.01 mm, which cuts the noise left by the
			// iteration.
			com2 = Math.Round( com2, 10 );
			com1 = Math.Round( com1, 10 );

			// Only the position carries over; elevation, obstruction and land use start at their
			// defaults.
			return new Wgs84Point( com1, com2 );
		}

		private void BearingToGavaghan( IWgs84Point destPt, out double forwardBearingDeg, out double backBearingDeg, out double distance )
		{
			forwardBearingDeg = 0.0;
			backBearingDeg = 0.0;
			distance = 0;
			if( this.Equals( destPt ) )
				return;

			var lat1 = this.Latitude_rad;
			var lon1 = this.Longitude_rad;
			var lat2 = destPt.Latitude_rad;
			var lon2 = destPt.Longitude_rad;
			var L = lon2 - lon1;
			var t1 = Math.Tan( lat1 );
			var t2 = (1d-_fWgs84)*t1;
			var ug1 = Math.Atan(t2);
			var si1 = Math.Sin( ug1 );
			var cos1 = Math.Cos( ug1 );

			var t3 = Math.Tan( lat2 );
			var t4 = (1 - _fWgs84) * t3;
			var ug2 = Math.Atan( t4 );

			var si2 = Math.Sin( ug2 );
			var cos2 = Math.Cos( ug2 );

			var cos1si2 = cos1 * si2;
			var cos1cos2 = cos1 * cos2;
			var si1si2 = si1 * si2;
			var si1cos2 = si1 * cos2;

			var λ = L;
			double q = 0;
			double a = 0;
			double deltaSigma = 0;
			bool converged = false;
			for( int iterations = 0; iterations < 10; iterations++ )
			{
				var λ_prev = λ;

				var si = Math.Sin( λ );
				var co = Math.Cos( λ );
				var t5 = cos1si2 - si1cos2 * co;
				var sinSqSigma = cos2 * si * cos2 * si + t5 * t5;
				var t6 = Math.Sqrt( sinSqSigma );
				var b = si1si2 + cos1cos2 * co;
				q = Math.Atan2( t6, b );
				// Coincident points give sinSqSigma == 0; this guard prevents dividing zero by
				// zero.
				var r = sinSqSigma == 0 ? 0 : cos1cos2 * si / t6;
				var l = Math.Asin( r );
				var cosl = Math.Cos( l );
				var x = cosl * cosl;
				var t7 = x == 0 ? 0 : b - 2 * si1si2 / x;
				var t8 = x * _a2b2b2Wgs84;
				var t9 = t7 * t7;
				a = 1 + t8 / 16384 * (4096 + t8 * (-768 + t8 * (320 - 175 * t8)));
				var t10 = t8 / 1024 * (256 + t8 * (-128 + t8 * (74 - 47 * t8)));
				deltaSigma = t10 * t6 * ( t7 + t10 / 4 * ( b * ( -1 + 2 * t9 ) - t10 / 6 * t7 * ( -3 + 4 * sinSqSigma ) * ( -3 + 4 * t9 ) ) );
				var t12 = _fWgs84 / 16 * x * (4 + _fWgs84 * (4 - 3 * x));
				λ = L + (1 - t12) * _fWgs84 * r * (q + t12 * t6 * (t7 + t12 * b * (-1 + 2 * t9)));
				// A relative change; it gives NaN or infinity when lambda is zero.
				var λ_del = Math.Abs( ( λ - λ_prev ) / λ );

				// At least three passes must run before convergence is accepted.
				if( iterations > 1 && λ_del < _TARGET_ACCURACY )
				{
					converged = true;
					break;
				}
			}

			var d = _bWgs84 * a * (q - deltaSigma);
			distance = d;

			if( converged == false )
			{
				// When there's no convergence, only one bearing gets set to 180, and the other
				// stays at 0.
				if( lat1 > lat2 )
				{
					forwardBearingDeg = 180.0;
				}
				else if( lat1 < lat2 )
				{
					backBearingDeg = 180.0;
				}
				else
				{
					Trace.WriteLine( "BearingToGavaghan no solution." );
				}
			}
			else
			{
				var l1 = Math.Atan2(cos2 * Math.Sin( λ ), (cos1si2 - si1cos2 * Math.Cos(λ)));
				if (l1 < 0)
					l1 += 2 * Math.PI;
				forwardBearingDeg = l1.RadToDeg();
				// The added pi turns the azimuth at the destination into the bearing back toward
				// this point.
				l1 = Math.Atan2(cos1 * Math.Sin(λ), -si1cos2 + cos1si2 * Math.Cos(λ)) + Math.PI;
				if(l1 < 0)
					l1 += 2 * Math.PI;
				backBearingDeg = l1.RadToDeg();
			}
		}

		private IWgs84Point TranslateToGavaghan( double bearingDeg, double distance )
		{
			double s = distance;
			var α1 = bearingDeg.DegToRad();
			var sinα1 = Math.Sin( α1 );
			var cosα1 = Math.Cos( α1 );
			var t1 = (1 - _fWgs84) * Math.Tan( Latitude_rad );
			var cosU1 = 1 / Math.Sqrt( 1 + t1 * t1 );
			var sinU1 = t1 * cosU1;
			var σ1 = Math.Atan2(t1, cosα1);
			var sinα = cosU1 * sinα1;
			var cosSqα = 1 - sinα * sinα;
			// Works out to cos^2(alpha) * (a^2 - b^2) / b^2, the same u^2 as _a2b2b2Wgs84.
			var B1 = cosSqα * 2.7233160610754688E+11 / _b2Wgs84; // uSq / B^2
			var A1 = 1 + B1 / 16384 * (4096 + B1 * (-768 + B1 * (320 - 175 * B1)));
			var B2 = B1 / 1024 * (256 + B1 * (-128 + B1 * (74 - 47 * B1)));
			var t2 = s / (_bWgs84 * A1);
			var t3 = _TwoPi;

			double t4 = 0;
			double t5 = 0;
			double cosSig = 0;

			// Starts with t3 at 2pi so the first pass always runs; nothing caps the iteration
			// count.
			while( Math.Abs( t2 - t3 ) > _TARGET_ACCURACY )
			{
				t4 = Math.Cos( 2 * σ1 + t2 );
				t5 = Math.Sin( t2 );
				cosSig = Math.Cos( t2 );
				var deltaSig = B2 * t5 * (t4 + B2 / 4 * (cosSig * (-1 + 2 * t4 * t4) - B2 / 6 * t4 * (-3 + 4 * t5 * t5) * (-3 + 4 * t4 * t4)));
				t3 = t2;
				t2 = s / (_bWgs84 * A1) + deltaSig;
			}

			var t6 = sinU1 * t5 - cosU1 * cosSig * cosα1; // denominator
			var φ2 = Math.Atan2(sinU1 * cosSig + cosU1 * t5 * cosα1, (1-_fWgs84)*Math.Sqrt(sinα * sinα + t6 * t6));
			var λ = Math.Atan2( t5 * sinα1, cosU1 * cosSig - sinU1 * t5 * cosα1 );
			var C = _fWgs84 / 16 * cosSqα * (4 + _fWgs84 * (4 - 3 * cosSqα));
			var λ2 = λ - (1 - C) * _fWgs84 * sinα * (t2 + C * t5 * (t4 + C * cosSig * (-1 + 2 * t4 * t4)));
			var φ2Deg = φ2 * (180.0 / Math.PI);
			// The result isn't wrapped, so it can land outside ±180 and make the constructor
			// throw.
			var λ2Deg = Longitude_deg + λ2 * (180.0 / Math.PI);

			return new Wgs84Point( λ2Deg, φ2Deg );
		}
		#endregion // DotSpatial members

		#region Overrides ----------------------------------------------------
		public override string ToString()
		{
			var rc = new StringBuilder();
			rc.AppendFormat( "{0}: ({1}, {2}, {3})", this.GetType().Name, X_deg, Y_deg, Z_m );
			return rc.ToString();
		}
		#endregion

		#region Implementation of IEquatable<IWgs84PointBasic> ---------------
		/// <summary>
		/// Indicates whether the current object is equal to another object of the same type.
		/// </summary>
		/// <returns>
		/// true if the current object is equal to the <paramref name="other"/> parameter; otherwise, false.
		/// </returns>
		public bool Equals( IWgs84PointBasic other )
		{
			var rc = false;
			if( other == null )
				return rc;

			var x_del = this.X_deg - other.X_deg;
			var y_del = this.Y_deg - other.Y_deg;
			// The tolerance is 1e-3 / 3600 degrees, one milliarcsecond, about 0.03 mm of latitude.
			// Z is not compared.
			rc = (Math.Abs( x_del ) < 0.00000000027777777777777777
				  && Math.Abs( y_del ) < 0.00000000027777777777777777);
			return rc;
		}

		public bool Equals( IWgs84Point other )
		{
			if( other == null )
				return false;

			var rc = Equals( (IWgs84PointBasic)other );
			return rc;
		}
		#endregion

		#region Spatial reference system descriptors ------------------------

		public static int Wgs84Epsg
		{
			// EPSG code 4326 is the WGS84 geographic 2D system.
			get { return 4326; }
		}

		public int Epsg
		{
			get { return Wgs84Epsg; }
		}

		public string ToWellKnownTextPoint()
		{
			// Follows the WKT axis order: longitude, then latitude.
			var rc = string.Format( System.Globalization.CultureInfo.InvariantCulture, "POINT({0} {1})", X_deg, Y_deg );
			return rc;
		}
		#endregion

		#region Calculations -------------------------------------------------
		/// <summary>
		/// Calculates meters per degree of latitude, given a latitude.
		/// </summary>
		/// <param name="latitudeDeg">Latitude, in degrees, at which the calculation is performed.</param>
		/// <returns>Meters per degree latitude.</returns>
		public static double CalcMetersPerDegLatitude( double latitudeDeg )
		{
			double latrad = latitudeDeg.DegToRad();
			// Series for the length of one degree of latitude. At 0° it gives 111132.954 - 559.822
			// + 1.175 = 110574.3 m.
			var rc = 111132.954 - 559.822 * Math.Cos( 2d * latrad ) + 1.175 * Math.Cos( 4 * latrad );
			return rc;
		}

		/// <summary>
		/// Calculates meters per degree of longitude, given a latitude.
		/// </summary>
		/// <param name="latitudeDeg">Latitude, in degrees, at which the calculation is performed.</param>
		/// <returns>Meters per degree longitude. </returns>
		public static double CalcMetersPerDegLongitude( double latitudeDeg )
		{
			double latrad = latitudeDeg.DegToRad();
			double sin = Math.Sin( latrad );
			// 1 - e^2 sin^2 stays positive for every real latitude, so this guard never fires on
			// finite input.
			double denom = 180.0 * Math.Sqrt( 1.0 - _esquared * sin * sin );

			// Guard against division by zero.
			if( denom == 0.0 )
				return 0.0;

			const double halfEquatorialCircumference = Math.PI * _aWgs84;
			// pi*a*cos(lat) / (180*sqrt(1 - e^2 sin^2 lat)). At the equator that is 20037508.34 /
			// 180, about 111319.5 m.
			var numerator = halfEquatorialCircumference * Math.Cos( latrad );
			var rc = numerator / denom;
			return rc;
		}
		#endregion

		private const double _TARGET_ACCURACY = 1.0E-12d;
		private const double _TwoPi = 6.2831853071795862;
		private const double _aWgs84 = 6378137.0;
		private const double _bWgs84 = 6356752.3142451793;
		private const double _1overfWgs84 = 298.257223563;
		private const double _fWgs84 = 0.0033528106647473664;
		private const double _esquared = 0.006694379990141089;
		private const double _a2Wgs84 = 40680631590769.0;
		private const double _b2Wgs84 = 40408299984661.453;
		private const double _a2b2b2Wgs84 = 0.0067394967422762393;

		private readonly double[] _xyDeg = new double[2];
		private readonly Wgs84ElevationDescriptor _elevDescr = new Wgs84ElevationDescriptor();
		private readonly Wgs84LulcDescriptor _lulcDescr = new Wgs84LulcDescriptor();
	}
}
