using System;
using System.Diagnostics;
using System.Diagnostics.Contracts;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.PropagationModel.Itm
{
    public class LrPropagationModel : IPropagationModel
    {
        public const string ModelName      = "Longley-Rice";
        public const string ShortModelName = "LR";

        /// <summary>
        /// One ITM engine per thread, so concurrent evaluations never share the native model state.
        /// </summary>
        private readonly System.Threading.ThreadLocal<NtiaItmModel> _itm = new System.Threading.ThreadLocal<NtiaItmModel>(() => new NtiaItmModel());

        /// <summary>
        /// Encodes the mode for the library: base mode plus 10 for point-to-point and 20 for
        /// interference, e.g. mode 1 with both flags gives 31.
        /// </summary>
        private static int VariabilityMode(LrVariabilityMode mode, LrVariabilityModeOptions options)
        {
            var calcMode = (int)mode;

            if (options.HasFlag(LrVariabilityModeOptions.PointToPoint))
                calcMode += 10;
            if (options.HasFlag(LrVariabilityModeOptions.Interference))
                calcMode += 20;

            return calcMode;
        }

        #region IPropagationModel members

        public string Description
        {
            get { return "Longley-Rice (LR) / Irregulary Terrain Model (ITM)"; }
        }

        public string Name
        {
            get { return ModelName; }
        }

        public string ShortName
        {
            get { return ShortModelName; }
        }

        IPropagationModelParameters IPropagationModel.CreateModelParameters()
        {
            return CreateModelParameters();
        }

        public LrPropagationModelParameters CreateModelParameters()
        {
            return new LrPropagationModelParameters();
        }

        IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
        {
            return CreateModelParameters(parameters);
        }

        public LrPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
        {
            var lrParams = parameters as ILrPropagationModelParameters;
            if (lrParams == null)
                throw new ArgumentException("Model parameters must be of type " + typeof(ILrPropagationModelParameters), "parameters");

            return new LrPropagationModelParameters(lrParams);
        }

        /// <summary>
        /// isError and errorMessage are ignored; error state comes only from errorNum through the
        /// result's IsError.
        /// </summary>
        public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
        {
            var result = new LrPropagationModelResult {Value = value, ErrorNum = errorNum};

            return result;
        }

        public void InitializeForPath(IPropagationModelParameters modelParameters, Infrastructure.Transmitter.ITransmitter tx, Infrastructure.Antenna.IAntennaInstallation txAi, Geo.IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m)
        {
        }

        /// <summary>
        /// Evaluate Longley-Rice point to point method.
        /// </summary>
        /// <param name="modelParameters">Propagation model parameters.  Clutter corrections are not calculated in default Longley-Rice model.</param>
        /// <param name="freespace">Freespace field result.</param>
        /// <param name="tx">Transmitter.</param>
        /// <param name="txAi">Transmitter antenna installation.</param>
        /// <param name="rxAgl_m">Receiver antenna installation height above terrain (path elevation) in meters above ground level (AGL).</param>
        /// <param name="path">Path to calculate field on.  Path is modified with displacement losses.</param>
        /// <param name="numPathPointsToUse">Number of path points to use for calculation.  Must be at least 2.</param>
        /// <param name="topoStepDistance_m">Path topo elevation step.</param>
        /// <param name="studyPointDistance_m">Study point distance from origin to calculate field at.  Longley-Rice does not interpolate between path topo linear model intervals.  Study point distance is not the same as path length.  Longley-Rice treats path as having a series of topo points at the specified step.</param>
        /// <exception cref="LrPropagationModelException">This exception indicates that an exception was raised by the 3rd party DLL and the exception has been passed through.  Parameter values may be out of range or other error calculating propagation path. This exception will terminate the calling process.</exception>
        public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters, IFreespaceResult freespace, Infrastructure.Transmitter.ITransmitter tx, Infrastructure.Antenna.IAntennaInstallation txAi, double rxAgl_m, Geo.IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double topoStepDistance_m, double studyPointDistance_m)
        {
            modelParameters.ThrowIfNull();
            tx.ThrowIfNull();
            txAi.ThrowIfNull();
            path.ThrowIfNull();

            // Path and point-count checks run before the type check, so bad geometry is reported
            // first.
            Validate.Require<ArgumentOutOfRangeException>(path.Path.Count > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points");
            Validate.Require<ArgumentOutOfRangeException>(topoStepDistance_m > 0, "Path step must be greater than 0");
            Validate.Require<ArgumentOutOfRangeException>(studyPointDistance_m > 0, "Path length must be greater than 0");

            var lrParams = modelParameters as ILrPropagationModelParameters;
            if (lrParams == null)
                throw new ArgumentException("Model parameters must be of type " + typeof(ILrPropagationModelParameters), "modelParameters");

            // Prep for ITM DLL calcs
            // Path in meters, path step in meters
            // -1 because library wants num intervals
            var num_intervals = numPathPointsToUse - 1;

            // The step may differ from the topo step when an averaging calculator is set on the
            // parameters.
            var point_step = lrParams.CalculatePointStep(topoStepDistance_m, studyPointDistance_m, numPathPointsToUse);

            if (PropagationModel.DetailLog.IsTraceEnabled)
            {
                PropagationModel.DetailLog.Trace("num intervals (pfl(1)) = {0}, step (pfl(2)) = {1}", num_intervals, point_step);
            }

            var result = new LrPropagationModelResult();

            var loss_db         = 0.0;
            var pt_prmode       = 0;
            var delta_h         = 0.0;
            var errnum          = 0;
            var general_elevation = 0.0;
            var txEffective_height = 0.0;
            var rxEffective_height = 0.0;

            try
            {
                // When the study point lies closer than one topo step, the library is not called
                // and the result keeps zero loss with mode 0.
                if (studyPointDistance_m >= topoStepDistance_m)
                {
                    var txantennaHeight_m = txAi.HeightAgl_m;
                    // ITM adjusts the path by displacement method, so always use p2p ITM dll mode
                    _itm.Value.MitaTia_point_to_pointMDH_2(
                        path.ElevationPlusObstructionList, num_intervals, point_step, 
                        txantennaHeight_m, rxAgl_m,
                        lrParams.SoilPermitivity, lrParams.SoilConductivity,
                        lrParams.SeaLevelRefractivity, lrParams.SurfaceRefractivity,
                        tx.TxFrequency_MHz, (int)lrParams.ClimateCode,
                        lrParams.HorizontalPolarization ? 0 : 1,
                        lrParams.TimeVariability, lrParams.LocationVariability, lrParams.SituationVariability,
                        VariabilityMode(lrParams.VariabilityMode, lrParams.VariabilityModeOptions),
                        out pt_prmode, out delta_h, out errnum, out loss_db,
                        out general_elevation, out txEffective_height, out rxEffective_height);
                }

                result.DeltaH               = delta_h;
                result.ErrorNum             = errnum;
                result.GeneralElevation     = general_elevation;
                result.Value                = loss_db;
                // Casts the raw mode code from the library; a code outside the enum still converts
                // without throwing.
                result.PropagationMode      = (LrPropagationMode)Enum.ToObject(typeof(LrPropagationMode), pt_prmode);
                result.RxEffectiveHeight    = rxEffective_height;                // maybe zero?
                result.TxEffectiveHeight    = txEffective_height;                // maybe zero?
            }
            catch (Exception x)
            {
                // int.MaxValue marks a failure inside the library call, distinct from the
                // library's own error numbers.
                result.ErrorNum = int.MaxValue;

                var msg = "Unknown LrPropagationModel exception";
                // Negative transmitter height is named in the message as a likely cause; otherwise
                // the message stays generic.
                if (txAi.HeightAgl_m < 0)
                {
                    msg = string.Format("LrPropagationModel exception may be due to transmitter antenna height {0} m is less than 0", txAi.HeightAgl_m);
                }

                // The partial result rides on the exception so callers can report what was filled
                // in before the failure.
                var ex = new LrPropagationModelException(msg, x) { ErrorResult = result };
                throw ex;
            }
            return result;
        }

        #endregion IPropagationModel members
    }
}
