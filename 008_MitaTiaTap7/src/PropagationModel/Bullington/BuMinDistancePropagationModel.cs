/*
 * Wraps the minimum-distance form of the Bullington calculation behind IPropagationModel and
 * defines its parameter class, which adds MinimumDistance_m to the shared base settings.
 * InitializeForPath passes the path and transmitter frequency to this thread's BuMinDistance_Impl.
 * Evaluate checks its arguments, requires IBuMinDistancePropagationModelParameters, and stores the
 * loss from Bu_Fld_Tap6 in a BuPropagationModelResult. Failures in the calculation are rethrown as
 * BuPropagationModelException.
 */
using System;
using System.Threading;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
	public class BuMinDistancePropagationModel : IPropagationModel
	{
		public string Description { get { return "Bullington (BU) - Minimum Distance"; } }

		public string Name { get { return "Bullington - Minimum Distance"; } }

		public string ShortName { get { return "BU"; } }

		IPropagationModelParameters IPropagationModel.CreateModelParameters()
		{
			return CreateModelParameters();
		}

		public BuMinDistancePropagationModelParameters CreateModelParameters()
		{
			return new BuMinDistancePropagationModelParameters();
		}


		IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
		{
			return CreateModelParameters(parameters);
		}

		/// <summary>
		/// Only parameters implementing IBuMinDistancePropagationModelParameters are accepted,
		/// since the copy needs MinimumDistance_m; others throw ArgumentException.
		/// </summary>
		public BuMinDistancePropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
		{
			var modelParams = parameters as IBuMinDistancePropagationModelParameters;
			if (modelParams == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuMinDistancePropagationModelParameters), "parameters");

			return new BuMinDistancePropagationModelParameters(modelParams);
		}

		/// <summary>
		/// Builds a result from the given values; no model calculation takes place.
		/// </summary>
		public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
		{
			var retval = new BuPropagationModelResult()
			{
				Value = value,
				IsError = isError,
				ErrorMessage = errorMessage,
				ErrorNum = errorNum
			};
			return retval;
		}

		public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m)
		{
			// Sets up only the calling thread's implementation instance, which is the one Evaluate
			// uses when later run on that same thread.
			_bu_impl.Value.InitializeForPath(path, tx.TxFrequency_MHz);
		}

		public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters, IFreespaceResult freespace, ITransmitter tx, IAntennaInstallation txAi, double rxAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double topoStepDistance_m, double studyPointDistance_m)
		{
			modelParameters.ThrowIfNull();
			tx.ThrowIfNull();
			txAi.ThrowIfNull();
			path.ThrowIfNull();
			// The first three checks bound numPathPointsToUse between 2 and the path length; the
			// step and study distances must be positive.
			Validate.Require<ArgumentOutOfRangeException>(path.Path.Count > 1, "Path must contain at least 2 points");
			Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse > 1, "Path must contain at least 2 points");
			Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points");
			Validate.Require<ArgumentOutOfRangeException>(topoStepDistance_m > 0, "Path step must be greater than 0");
			Validate.Require<ArgumentOutOfRangeException>(studyPointDistance_m > 0, "Path length must be greater than 0");

			// The typed parameters are passed straight to Bu_Fld_Tap6, so MinimumDistance_m
			// reaches the calculation through them.
			var modelParams = modelParameters as IBuMinDistancePropagationModelParameters;
			if (modelParams == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuMinDistancePropagationModelParameters), "modelParameters");

			var retVal = new BuPropagationModelResult();


			// Any exception from the calculation surfaces as BuPropagationModelException, carrying
			// the original as its inner exception.
			try
			{
				var buImpl = _bu_impl.Value;
				double loss = buImpl.Bu_Fld_Tap6(modelParams, tx, txAi, rxAgl_m, path, numPathPointsToUse, studyPointDistance_m);
				retVal.Value = loss;
			}
			catch (Exception ex)
			{
				retVal.ErrorNum = int.MaxValue;
				throw new BuPropagationModelException("Unknown BuMinDistancePropagationModel exception", ex);
			}

			return retVal;
		}

		/// <summary>
		/// Created lazily once per thread, so parallel evaluations on different threads never share
		/// implementation state.
		/// </summary>
		private readonly ThreadLocal<BuMinDistance_Impl> _bu_impl = new ThreadLocal<BuMinDistance_Impl>(() => new BuMinDistance_Impl());

	}

	public class BuMinDistancePropagationModelParameters : PropagationModelParametersBase, IBuMinDistancePropagationModelParameters
	{
		/// <summary>
		/// Backing field for MinimumDistance_m; it starts at 0 for the parameterless constructor.
		/// </summary>
		private double _minimumDistanceM;
		
		public BuMinDistancePropagationModelParameters()
		{
			Description = "Bullington (Minimum Distance)";
			Notes = string.Empty;
		}

		public BuMinDistancePropagationModelParameters(IBuMinDistancePropagationModelParameters buParams)
			: base(buParams)
		{
			buParams.ThrowIfNull();

			// Assigned through the setter, so PropertyChanged fires unless the copied value is 0,
			// the field's starting value.
			MinimumDistance_m = buParams.MinimumDistance_m;
		}

		IPropagationModel IPropagationModelParameters.CreatePropagationModel()
		{
			return CreatePropagationModel();
		}

		public BuMinDistancePropagationModel CreatePropagationModel()
		{
			return new BuMinDistancePropagationModel();
		}

		public double MinimumDistance_m
		{
			get { return _minimumDistanceM; }
			set
			{
                // Exact comparison: re-assigning the same value raises no notification, while any
                // other value, even one within EqualityTolerance, does.
                if (value.Equals(_minimumDistanceM)) return;
				_minimumDistanceM = value;
				RaisePropertyChanged("MinimumDistance_m");
			}
		}

		/// <summary>
		/// Returns false for null or for parameter types lacking MinimumDistance_m, then defers to
		/// the typed overload.
		/// </summary>
		public override bool Equals(IPropagationModelParameters other)
		{
            //ReSharper disable CompareNonConstrainedGenericWithNull
            if (other == null) return false;
            //ReSharper restore CompareNonConstrainedGenericWithNull

			var buParams = other as IBuMinDistancePropagationModelParameters;
			if (buParams == null) return false;

			return Equals(buParams);
		}

		public bool Equals(IBuMinDistancePropagationModelParameters other)
		{
			if (other == null) return false;

			// The base settings must match, and MinimumDistance_m must agree within
			// EqualityTolerance, so tiny floating differences do not make two sets unequal.
			var retval = base.Equals(other) && this.MinimumDistance_m.EqualsWithTolerance(other.MinimumDistance_m, EqualityTolerance);

			return retval;
		}
	}

}
