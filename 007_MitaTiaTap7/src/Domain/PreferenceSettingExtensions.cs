/*
 * Reflection helpers that reset or copy every public PreferenceSetting property of any object,
 * whatever its T, so preference classes need not list their settings one by one.
 */
using System.Reflection;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Domain
{
    public static class PreferenceSettingExtensions
    {
        public static void ResetAllPreferenceSettingsToDefault(this object prefObject)
        {
            var properties = prefObject.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);

            foreach (var prop in properties)
            {
                if (prop.PropertyType.IsSubclassOfRawGeneric(typeof(PreferenceSetting<>)))
                {
                    var pref = prop.GetValue(prefObject, null);
                    // Invoked by name because T is not known at compile time.
                    pref.GetType().InvokeMember("ResetToDefault",
                                                BindingFlags.Instance | BindingFlags.Public |
                                                BindingFlags.InvokeMethod, null,
                                                pref, null);
                }
            }
        }

        /// <summary>
        /// Pairs properties by name only, and skips any name missing on the model or any null
        /// setting there. Only Value moves across, read and written by reflection, so the target
        /// keeps its own default, bounds and display texts.
        /// </summary>
        public static void CopyAllPreferenceSettingsFrom(this object prefObject, object model)
        {
            var properties = prefObject.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);

            foreach (var prop in properties)
            {
                if (!prop.PropertyType.IsSubclassOfRawGeneric(typeof(PreferenceSetting<>))) continue;
                var modelProp = model.GetType().GetProperty(prop.Name);
                if (modelProp == null) continue;

                var prefPropValue = prop.GetValue(prefObject, null);
                var modelPropValue = modelProp.GetValue(model, null);
                if (modelPropValue == null) continue;
                // Value is looked up on each side's runtime type, so the two settings need
                // matching T for SetValue to accept the value.
                var modelValue = modelPropValue.GetType().GetProperty("Value", BindingFlags.Public | BindingFlags.Instance).GetValue(modelPropValue, null);

                prefPropValue.GetType().GetProperty("Value", BindingFlags.Public | BindingFlags.Instance).SetValue(prefPropValue, modelValue, null);
            }
        }
    }
}
