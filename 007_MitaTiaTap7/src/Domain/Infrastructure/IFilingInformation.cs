/*
 * Holds the text fields of a facility's filing block, from project and Usi through call sign,
 * address parts, and location and path numbers, to name and antenna key and number. Every field is
 * a plain settable string.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   /// <summary>
   /// Filing Information Structure
   /// </summary>
   public interface IFilingInformation : IEquatable<IFilingInformation>
   {
      //============ SMNL Filing Information Block stuff ==========//
      string Project { get; set; }
      /// <summary>
      /// Usi - 18 chars
      /// </summary>
      string Usi { get; set; }
      string CallSign { get; set; }
      string Address { get; set; }
      string County { get; set; }
      string City { get; set; }
      string State { get; set; }
      string LocationNumber { get; set; }
      string PathNumber { get; set; }
      string Name { get; set; }
      string AntennaKey { get; set; }
      string AntennaNumber { get; set; }
   }
}
