/*
 * Exposes only a read-only Engineer name string.
 */
namespace MitaTia.Tap7.Domain
{
   public interface IUserManager
   {
      string Engineer { get; }
   }
}
