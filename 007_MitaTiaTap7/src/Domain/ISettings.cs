/*
 * Base contract for a named settings group: a key, display text, merging and reset.
 */
namespace MitaTia.Tap7.Domain
{
   public interface ISettings
   {
      string Key { get; }
      string DisplayName { get; }
      string DisplayDescription { get; }
      void MergeSettings( ISettings newSettings );
      void ResetToDefault();
   }
}
