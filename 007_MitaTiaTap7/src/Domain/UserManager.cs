/*
 * Keeps the engineer name as one plain read-write property.
 */
namespace MitaTia.Tap7.Domain
{
    public class UserManager : IUserManager
    {
        public string Engineer { get; set; }
    }
}
