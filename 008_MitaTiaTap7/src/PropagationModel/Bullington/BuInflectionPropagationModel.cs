/*
 * Wraps the inflection form of the Bullington calculation behind IPropagationModel and defines its
 * parameter class. A caller runs InitializeForPath, which sets up this thread's
 * BuInflection_Impl_2 with a Fresnel zone for the transmitter frequency, and then runs Evaluate
 * for each study point on the same thread. Evaluate checks its arguments, requires
 * IBuPropagationModelParameters, and stores the summed loss from Bu_Fld_Tap6 in a
 * BuPropagationModelResult. Failures in the calculation come back as BuPropagationModelException.
 */
using System;
using System.Runtime.CompilerServices;
using System.Threading;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Extensions;
using MitaTia.Tap7.PropagationModel;
using MitaTia.Tap7.RF;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
	public class BuInflectionPropagationModel : IPropagationModel
	{
		public string Description { get { return "Bullington (BU) - Inflection"; } }

		public string Name { get { return "Bullington - Inflection"; } }

		public string ShortName { get { return "BU"; } }

		IPropagationModelParameters IPropagationModel.CreateModelParameters()
		{
			return CreateModelParameters();
		}

		public BuInflectionPropagationModelParameters CreateModelParameters()
		{
			return new BuInflectionPropagationModelParameters();
		}


		IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
		{
			return CreateModelParameters(parameters);
		}

		/// <summary>
		/// Accepts any IBuPropagationModelParameters, such as the Figure 12 set, and copies it
		/// through the base constructor; anything else throws ArgumentException.
		/// </summary>
		public BuInflectionPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
		{
			var modelParams = parameters as IBuPropagationModelParameters;
			if (modelParams == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuPropagationModelParameters), "parameters");

			return new BuInflectionPropagationModelParameters(modelParams);
		}

		/// <summary>
		/// Packages caller-supplied values into a result without running the model.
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

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
		public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m)
		{
			// Only the frequency is used here. Because _bu_impl is per thread, this must run on
			// the thread that later calls Evaluate; a thread that skipped it has no Fresnel zone,
			// and its evaluation fails.
			_bu_impl.Value.InitializeForPath(path, tx.TxFrequency_MHz);
		}

		public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters, IFreespaceResult freespace, ITransmitter tx, IAntennaInstallation txAi, double rxAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double topoStepDistance_m, double studyPointDistance_m)
		{
			modelParameters.ThrowIfNull();
			tx.ThrowIfNull();
			txAi.ThrowIfNull();
			path.ThrowIfNull();
			// At least two points are needed because the loss loop starts at index 1, and the
			// upper limit on numPathPointsToUse keeps that loop inside path.Path.
			Validate.Require<ArgumentOutOfRangeException>(path.Path.Count > 1, "Path must contain at least 2 points");
			Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse > 1, "Path must contain at least 2 points");
			Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points");
			Validate.Require<ArgumentOutOfRangeException>(topoStepDistance_m > 0, "Path step must be greater than 0");
			Validate.Require<ArgumentOutOfRangeException>(studyPointDistance_m > 0, "Path length must be greater than 0");

			var modelParams = modelParameters as IBuPropagationModelParameters;
			if (modelParams == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuPropagationModelParameters), "modelParameters");

			var retVal = new BuPropagationModelResult();


			// Any exception from the calculation is rethrown as BuPropagationModelException, with
			// the original kept as the inner exception.
			try
			{
				var buImpl = _bu_impl.Value;
				double loss = buImpl.Bu_Fld_Tap6(modelParams, tx, txAi, rxAgl_m, path, numPathPointsToUse, studyPointDistance_m);

				retVal.Value = loss;
			}
			catch (Exception ex)
			{
				retVal.ErrorNum = int.MaxValue;
				throw new BuPropagationModelException("Unknown BuInflectionPropagationModel exception", ex);
			}

			return retVal;
		}

		/// <summary>
		/// Each thread lazily gets its own implementation, so concurrent evaluations never share
		/// the Fresnel zone that InitializeForPath stores.
		/// </summary>
		private readonly ThreadLocal<BuInflection_Impl_2> _bu_impl = new ThreadLocal<BuInflection_Impl_2>(() => new BuInflection_Impl_2());

	}

	/// <summary>
	/// Adds no settings of its own; copying and comparison come from
	/// PropagationModelParametersBase.
	/// </summary>
	public class BuInflectionPropagationModelParameters : PropagationModelParametersBase, IBuPropagationModelParameters
	{
		public BuInflectionPropagationModelParameters()
		{
			Description = "Bullington (Inflection)";
			Notes = string.Empty;
		}

		/// <summary>
		/// The base constructor runs before the body, so a null argument reaches it before
		/// ThrowIfNull does.
		/// </summary>
		public BuInflectionPropagationModelParameters(IBuPropagationModelParameters buParams)
			: base(buParams)
		{
			buParams.ThrowIfNull();
		}

		IPropagationModel IPropagationModelParameters.CreatePropagationModel()
		{
			return CreatePropagationModel();
		}

		public BuInflectionPropagationModel CreatePropagationModel()
		{
			return new BuInflectionPropagationModel();
		}

		/// <summary>
		/// Returns false for null or for parameters that are not IBuPropagationModelParameters,
		/// then defers to the typed overload.
		/// </summary>
		public override bool Equals(IPropagationModelParameters other)
		{
            //ReSharper disable CompareNonConstrainedGenericWithNull
            if (other == null) return false;
            //ReSharper restore CompareNonConstrainedGenericWithNull

			var buParams = other as IBuPropagationModelParameters;
			if (buParams == null) return false;

			return Equals(buParams);
		}

		public bool Equals(IBuPropagationModelParameters other)
		{
			if (other == null) return false;

			var retval = base.Equals(other);

			return retval;
		}
	}
}
