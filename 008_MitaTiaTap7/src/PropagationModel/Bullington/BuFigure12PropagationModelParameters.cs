/*
 * Holds the user-editable Figure 12 Bullington settings (description, notes and effective earth
 * curvature) and creates a matching BuFigure12PropagationModel on request.
 */
using MitaTia.Tap7.Mvvm;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
	public partial class BuFigure12PropagationModelParameters : SimplestInpcBase, IBuPropagationModelParameters
	{
		public BuFigure12PropagationModelParameters()
		{
			Description = "Bullington (Figure 12)";
			Notes = string.Empty;
		}

		IPropagationModel IPropagationModelParameters.CreatePropagationModel()
		{
			return CreatePropagationModel();
		}

		/// <summary>
		/// The model is constructed without arguments, so this call hands it none of these
		/// settings.
		/// </summary>
		public BuFigure12PropagationModel CreatePropagationModel()
		{
			return new BuFigure12PropagationModel();
		}

		public string Description
		{
			get;
			set;
		}

		public string Notes
		{
			get;
			set;
		}


		public double EffectiveCurvature { get; set; }
	}
}
