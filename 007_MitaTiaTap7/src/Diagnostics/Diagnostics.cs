using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Study;

namespace MitaTia.Tap7.Diagnostics
{
}
