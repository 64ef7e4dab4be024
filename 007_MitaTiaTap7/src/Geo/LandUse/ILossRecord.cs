/*
 * One loss entry of a loss template for a land use value over a frequency range from
 * LoFrequency_MHz to HiFrequency_MHz, with Loss_dB and two further OkArea and OkStreet losses,
 * raising change notifications.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Geo.LandUse
{
    public interface ILossRecord : IEquatable<ILossRecord>, INotifyPropertyChanged
    {
        Guid Id { get; }

        Guid LossTemplateId { get; }

        ILossTemplate LossTemplate { get; }

        ILandUseValueDescriptor LandUse { get; set; }

        double LoFrequency_MHz { get; set; }

        double HiFrequency_MHz { get; set; }

        double Loss_dB { get; set; }

        double OkAreaLoss_dB { get; set; }

        double OkStreetLoss_dB { get; set; }
    }
}
