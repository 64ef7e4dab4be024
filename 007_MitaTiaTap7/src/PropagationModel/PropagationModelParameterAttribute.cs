using System;

namespace MitaTia.Tap7.PropagationModel
{
    /// <summary>
    /// Marks a property of a propagation model's parameters with its parameter name and, where
    /// given, its units.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class PropagationModelParameterAttribute : Attribute
    {
        public PropagationModelParameterAttribute(string name)
            : this(name, null)
        {
        }

        public PropagationModelParameterAttribute(string name, string units)
        {
            Name = name;
            Units = units;
        }

        public string Name { get; private set; }

        public string Units { get; private set; }
    }
}
