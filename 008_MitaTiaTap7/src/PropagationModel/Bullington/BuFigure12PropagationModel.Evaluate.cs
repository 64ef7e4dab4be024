/*
 * Handles the per-call work of the Figure 12 Bullington model: it builds the model's parameter
 * object, wraps raw values as results, prepares a path and evaluates the loss at one study point.
 * InitializeForPath must run before Evaluate on the same thread, because both use that thread's
 * own BuFigure12_Impl and only InitializeForPath sets its Fresnel zone from the transmit
 * frequency. Evaluate checks its inputs, gets the loss from Bu_Fld_Tap6 and wraps any failure
 * there in BuPropagationModelException.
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
	/// <summary>
	/// The evaluating half of the Figure 12 model: one equivalent knife edge per path (BuFigure12_Impl).
	/// </summary>
	public partial class BuFigure12PropagationModel
	{
		/// <summary>
		/// Each thread gets its own implementation, created on first use, so paths studied in
		/// parallel keep separate Fresnel-zone state. The state that InitializeForPath sets is seen
		/// only by Evaluate calls on the same thread.
		/// </summary>
		private readonly ThreadLocal<BuFigure12_Impl> _bu_impl = new ThreadLocal<BuFigure12_Impl>(() => new BuFigure12_Impl());

		public IPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
		{
			// Any Bullington parameter type is accepted, and its three shared values are copied
			// into a new Figure 12 parameter object; any other type throws ArgumentException.
			var modelParams = parameters as IBuPropagationModelParameters;
			if (modelParams == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuPropagationModelParameters), "parameters");

			return new BuFigure12PropagationModelParameters
			{
				Description = modelParams.Description,
				Notes = modelParams.Notes,
				EffectiveCurvature = modelParams.EffectiveCurvature
			};
		}

		public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
		{
			return new BuPropagationModelResult {Value = value, IsError = isError, ErrorMessage = errorMessage, ErrorNum = errorNum};
		}

		public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m)
		{
			// Only the transmit frequency is read here; the model parameters, the antenna
			// installation, the path and the step are not used.
			_bu_impl.Value.InitializeForPath(path, tx.TxFrequency_MHz);
		}

		public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters, IFreespaceResult freespace, ITransmitter tx, IAntennaInstallation txAi, double rxAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double topoStepDistance_m, double studyPointDistance_m)
		{
			modelParameters.ThrowIfNull();
			tx.ThrowIfNull();
			txAi.ThrowIfNull();
			path.ThrowIfNull();
			// Two points are the fewest that give a profile between the start and a study point.
			// numPathPointsToUse may be less than the path's point count, which cuts the profile
			// short for a nearer study point.
			Validate.Require<ArgumentOutOfRangeException>(path.Path.Count > 1, "Path must contain at least 2 points");
			Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse > 1, "Path must contain at least 2 points");
			Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points");
			Validate.Require<ArgumentOutOfRangeException>(topoStepDistance_m > 0, "Path step must be greater than 0");
			Validate.Require<ArgumentOutOfRangeException>(studyPointDistance_m > 0, "Path length must be greater than 0");

			var modelParams = modelParameters as IBuPropagationModelParameters;
			if (modelParams == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuPropagationModelParameters), "modelParameters");

			var retVal = new BuPropagationModelResult();
			try
			{
				// Bu_Fld_Tap6 returns the loss as a positive dB value, so Value holds a loss.
				retVal.Value = _bu_impl.Value.Bu_Fld_Tap6(modelParams, tx, txAi, rxAgl_m, path, numPathPointsToUse, studyPointDistance_m);
			}
			catch (Exception ex)
			{
				// Any exception from the calculation is rethrown wrapped, with the caught
				// exception as the inner one. This includes the one raised when InitializeForPath
				// was not called on this thread and the Fresnel zone is still unset.
				throw new BuPropagationModelException("Unknown BuFigure12PropagationModel exception", ex);
			}
			return retVal;
		}
	}

	public partial class BuFigure12PropagationModelParameters
	{
		public bool Equals(IPropagationModelParameters other)
		{
			var buParams = other as IBuPropagationModelParameters;
			if (buParams == null) return false;

			// Equality compares the description, the notes and the curvature within the shared
			// tolerance, so any Bullington parameter type with matching values counts as equal.
			return string.Equals(Description, buParams.Description)
			       && string.Equals(Notes, buParams.Notes)
			       && EffectiveCurvature.EqualsWithTolerance(buParams.EffectiveCurvature, PropagationModelParametersBase.EqualityTolerance);
		}
	}
}
