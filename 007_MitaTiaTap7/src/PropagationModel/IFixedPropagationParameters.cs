namespace MitaTia.Tap7.PropagationModel
{
    /// <summary>
    /// Names of the parameters that every propagation model's parameters hold
    /// (see <see cref="IPropagationModelParameters"/>). A static class, since net48 allows no
    /// constants in an interface; callers read it as FP.Description and so on.
    /// </summary>
    public static class IFixedPropagationParameters
    {
        public const string Description = "Description";

        public const string Notes = "Notes";

        public const string EffectiveCurvature = "EffectiveCurvature";
    }
}
