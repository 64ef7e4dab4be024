/*
 * Declares one item of a portfolio: its own Guid, a PortfolioId Guid, an absolute Uri,
 * circumscribed and inscribed extents, pixel height and width, optional elevation bounds and an
 * encoding string. Like IPortfolio, it raises change notifications and is equatable.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Geo.Portfolio
{
    public interface IPortfolioItem : IEquatable<IPortfolioItem>, INotifyPropertyChanged
    {
        Guid Id { get; }

        Guid PortfolioId { get; }

        Uri AbsoluteUri { get; set; }

        IGeoBoundingBox CircumscribedExtent { get; set; }

        IGeoBoundingBox InscribedExtent { get; set; }

        /// <summary>
        /// Pixel height and width are plain doubles and must always be set, while the portfolio
        /// keeps its pixel bounds nullable.
        /// </summary>
        double PixelHeight_m { get; set; }

        double PixelWidth_m { get; set; }

        double? MinElevation_m { get; set; }

        double? MaxElevation_m { get; set; }

        string Encoding { get; set; }        
    }
}
