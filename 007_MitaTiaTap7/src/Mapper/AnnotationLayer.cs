/*
 * Describes a map layer of annotations with a visibility flag, a name and a list of IAnnotation
 * items. ToString returns the name.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Mapper
{
    public class AnnotationLayer : IAnnotationLayer
    {
        #region Constructors

        /// <summary>
        /// Default constructor initializes to a false ...
        /// </summary>
        public AnnotationLayer ( )
        {
            // Name and Annotations are left null by this constructor.
            this.IsVisible = false; 
        }       //  default constructor

        /// <summary>
        /// Copies the three properties but shares the same Annotations list instance with the
        /// source, so adding to one list adds to both. A null argument fails with
        /// NullReferenceException on the first property read.
        /// </summary>
        public AnnotationLayer ( IAnnotationLayer annotationLayer )
        {
            this.IsVisible      = annotationLayer.IsVisible;
            this.Name           = annotationLayer.Name;
            this.Annotations    = annotationLayer.Annotations;
        }

        #endregion

        #region Properties

        public bool             IsVisible           { get; set; }

        public string           Name                { get; set; }
        
        public IList<IAnnotation> Annotations  { get; set; }

        #endregion

        #region Overridden methods

        public override string ToString ( )
        {
            return this.Name;
        }

        #endregion

    }
}
