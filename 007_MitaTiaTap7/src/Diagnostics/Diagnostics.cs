using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.PropagationModel.Itm;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Geo.Diagnostics;
using MitaTia.Tap7.GeoData.Diagnostics;
using MitaTia.Tap7.PropagationModel.Itm.Diagnostics;

namespace MitaTia.Tap7.Diagnostics
{
}
