/*
 * Holds one class break for map styling: a numeric level, the WPF Color tied to it and a
 * description.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class provides the default implementation of a ClassBreak
    /// </summary>
    public class Classbreak : IClassbreak
    {
        #region Constructors

        /// <summary>
        /// Defaults to level 0.0, gray and an empty description.
        /// </summary>
        public Classbreak ( )
        {
            this.Level              = 0.0;
            this.LevelColor         = System.Windows.Media.Colors.Gray;
            this.Description        = string.Empty;
        }

        /// <summary>
        /// Copies all three values after ThrowIfNull. Color is a struct, so the copied color does
        /// not change when the source's does.
        /// </summary>
        public Classbreak ( IClassbreak classbreak )
        {
            classbreak.ThrowIfNull ( );
            this.Level              = classbreak.Level;
            this.LevelColor         = classbreak.LevelColor;
            this.Description        = classbreak.Description;
        }

        /// <summary>
        /// No checks are made; the level, color and description are stored as given.
        /// </summary>
        public Classbreak ( double level, System.Windows.Media.Color levelColor, string description )
        {
            this.Level              = level;
            this.LevelColor         = levelColor;
            this.Description        = description;
        }

        #endregion

        #region Properties

        public double Level
        {
            get;
            set;
        }

        public System.Windows.Media.Color LevelColor
        {
            get;
            set;
        }

        public string Description
        {
            get;
            set;
        }

        #endregion
    }
}
