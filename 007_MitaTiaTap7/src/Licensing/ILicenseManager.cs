/*
 * Answers with a bool whether a feature, named by a string, is licensed.
 */
using MitaTia.Tap7.Common;

namespace MitaTia.Tap7.Licensing
{
    public interface ILicenseManager
    {
        bool IsLicensed(string featureName);
    }    
}
