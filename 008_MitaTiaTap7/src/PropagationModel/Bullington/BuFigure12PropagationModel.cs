/*
 * Supplies the display description, name and short name for the Figure 12 Bullington model, and
 * returns a new, default-valued parameter object on every CreateModelParameters call.
 */
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
	public partial class BuFigure12PropagationModel : IPropagationModel
	{
		public string Description { get { return "Bullington (BU) - Figure 12"; } }

		public string Name { get { return "Bullington"; } }

		public string ShortName { get { return "BU"; } }

		public IPropagationModelParameters CreateModelParameters()
		{
			return new BuFigure12PropagationModelParameters();
		}

	}
}
