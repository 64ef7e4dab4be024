/*
 * Holds the two file names the view edits and works out whether generation is possible. A change
 * to either name re-raises CanGenerate so bound controls read the getter again.
 */
using System;
using MitaTia.Tap7.Mvvm;
using System.IO;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures;

namespace Tap6AccelTools.SurfaceFeatureToShapefile
{
    public class SurfaceFeatureToShapefileVm : SimplestInpcBase
    {
        private string _surfaceFeatureFilename;
        public string SurfaceFeatureFilename
        {
            get { return _surfaceFeatureFilename; }
            set
            {
                SetProperty(ref _surfaceFeatureFilename, value, "SurfaceFeatureFilename");

                // Picking an existing input fills in a default output name, but only while the
                // output is still blank, so a name the user chose is kept.
                if (String.IsNullOrWhiteSpace(ShapefileFilename) && File.Exists(_surfaceFeatureFilename))
                {
                    string shpfile = Tap6SurfaceFeatureToShapefileConverter.Tap7ShapefileNameFromTap6SurfaceFeatureDbfName(_surfaceFeatureFilename);
                    ShapefileFilename = shpfile;
                }

                // The value assigned here is ignored; the CanGenerate setter only raises its
                // change notification.
                CanGenerate = false;
            }
        }

        private string _shapefileFilename;
        public string ShapefileFilename
        {
            get { return _shapefileFilename; }
            set
            {
                SetProperty(ref _shapefileFilename, value, "ShapefileFilename");
                CanGenerate = false;
            }
        }

        /// <summary>
        /// Recomputed on every read: false when either name is blank; otherwise the input file must
        /// exist and the output name must pass FileUtility.IsValidFilename.
        /// </summary>
        public bool CanGenerate
        {
            get
            {
                if (String.IsNullOrWhiteSpace(SurfaceFeatureFilename) || String.IsNullOrWhiteSpace(ShapefileFilename))
                    return false;

                bool canGenerate = File.Exists(SurfaceFeatureFilename) && FileUtility.IsValidFilename(ShapefileFilename);
                return canGenerate;
            }
            set { RaisePropertyChanged("CanGenerate"); }
        }
    }
}
