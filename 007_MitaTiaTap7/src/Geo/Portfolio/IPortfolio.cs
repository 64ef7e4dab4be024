/*
 * Declares a portfolio: a fixed Guid Id, a settable name and description, a circumscribed extent,
 * and optional pixel and elevation bounds. It raises property-change notifications and compares to
 * other portfolios through IEquatable.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Geo.Portfolio
{
    public interface IPortfolio : IEquatable<IPortfolio>, INotifyPropertyChanged
    {
        Guid Id { get; }

        string Name { get; set; }

        string Description { get; set; }

        IGeoBoundingBox CircumscribedExtent { get; set; }

        /// <summary>
        /// The pixel and elevation bounds are nullable, so a portfolio may leave any of them unset.
        /// </summary>
        double? MinPixel_m { get; set; }

        double? MaxPixel_m { get; set; }

        double? MinElevation_m { get; set; }

        double? MaxElevation_m { get; set; }
    }
}
