/*
 * Lets the user pick a TAP6 surface feature DBF and an output shapefile path through file dialogs,
 * then converts the one into the other when Generate is pressed. Each dialog writes its result
 * into the view model, which is held as the DataContext. Generate first runs
 * ValidateBeforeGenerate, which can stop the run or ask for confirmation. It then sets the
 * GdalTap6 runtime environment, creates the GeoModule once for later reuse, and calls the
 * converter. Any failure is logged together with its whole inner-exception chain through NLog and
 * then reported in a message box.
 */
using System;
using System.IO;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Shapes;
using Microsoft.Win32;
using NLog;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Tap6Compatibility;
using MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures;

namespace Tap6AccelTools.SurfaceFeatureToShapefile
{
    /// <summary>
    /// Interaction logic for SurfaceFeatureToShapefileView.xaml
    /// </summary>
    public partial class SurfaceFeatureToShapefileView : UserControl
    {
        /// <summary>
        /// Created on the first Generate click that passes validation and kept for the life of the
        /// view, so later conversions reuse its spatial reference factory.
        /// </summary>
        private GeoModule _gm;

        public SurfaceFeatureToShapefileView()
        {
            InitializeComponent();

            // The view model exists only as the DataContext, and the Viewmodel property casts it
            // back, so a DataContext of any other type would make every handler throw.
            this.DataContext = new SurfaceFeatureToShapefileVm();
        }

        private SurfaceFeatureToShapefileVm Viewmodel
        {
            get { return (SurfaceFeatureToShapefileVm)this.DataContext; }
        }

        private void BrowseSurfaceFeatureButton_Click(object sender, RoutedEventArgs e)
        {
            // With CheckFileExists on, the dialog rejects names that don't exist, so only an
            // existing input file reaches the view model; cancelling leaves the current name
            // unchanged.
            OpenFileDialog ofd = new OpenFileDialog
            {
                CheckFileExists = true,
                CheckPathExists = true,
                DefaultExt = ".dbf",
                Filter = "TAP6 Surface Features|*.dbf|All Files|*.*",
                InitialDirectory = Tap6Environment.GetSurfaceFeaturesFolder(),
                Multiselect = false,
                Title = "Choose TAP6 Surface Feature File",
            };

            if (ofd.ShowDialog() != true)
                return;

            Viewmodel.SurfaceFeatureFilename = ofd.FileName;
        }

        private void BrowseShapefileButton_Click(object sender, RoutedEventArgs e)
        {
            // An open dialog with CheckFileExists off works as a save picker: a new name may be
            // typed, but its folder must exist.
            OpenFileDialog ofd = new OpenFileDialog
            {
                CheckFileExists = false,
                CheckPathExists = true,
                DefaultExt = ".shp",
                Filter = "Shapefile|*.shp|All Files|*.*",
                InitialDirectory = Tap6Environment.GetSurfaceFeaturesFolder(),
                Multiselect = false,
                Title = "Shapefile Name",
            };

            if (ofd.ShowDialog() != true)
                return;

            Viewmodel.ShapefileFilename = ofd.FileName;
        }

        private void GenerateButton_Click(object sender, RoutedEventArgs e)
        {
            // Validation runs before any runtime setup, so a rejected run touches neither GdalTap6
            // nor the GeoModule.
            bool validated = ValidateBeforeGenerate();

            if (!validated)
                return;

            try
            {
                // ReportException is passed here as a callback; it is the same routine the catch
                // block below uses for logging.
                GdalTap6.SetRuntimeEnvironment(false, ReportException);

                if (_gm == null)
                {
                    _gm = new GeoModule();
                    // The null is cast to IApplicationSettings so that overload of Initialize is
                    // chosen.
                    _gm.Initialize((IApplicationSettings)null);
                }

                // Both names are taken from the view model as they stand after validation.
                Tap6SurfaceFeatureToShapefileConverter.Convert
                    (Viewmodel.SurfaceFeatureFilename
                    , Viewmodel.ShapefileFilename
                    , true
                    , _gm.SpatialReferenceFactory
                    );

                string msg = "Shapefile has been created\n\nYou may add it as a layer to HDCoverage, HDMapper, or another GIS application.";

                MessageBox.Show
                    (Application.Current.MainWindow
                    , msg
                    , "Shapefile Generated"
                    , MessageBoxButton.OK
                    , MessageBoxImage.None
                    );
            }
            catch (Exception ex)
            {
                // Logging comes first so the details are recorded, because the dialog below shows
                // only a generic message.
                ReportException(ex);

                MessageBox.Show
                    (Application.Current.MainWindow
                    , "Unexpected exception has occurred.\n\nPlease contact MitaTia Tech Support."
                    , "Unexpected Exception"
                    , MessageBoxButton.OK
                    , MessageBoxImage.Error
                    );
            }
        }

        /// <summary>
        /// Runs three checks in order and returns false at the first one the user doesn't get past.
        /// The input must exist; a null or empty name also fails File.Exists. An existing output
        /// needs a Yes. An input whose folder already holds a .shp with the same base name needs an
        /// OK.
        /// </summary>
        private bool ValidateBeforeGenerate()
        {
            if (!File.Exists(Viewmodel.SurfaceFeatureFilename))
            {
                MessageBox.Show
                    (Application.Current.MainWindow
                    , "Surface feature file not found"
                    , "File Not Found"
                    , MessageBoxButton.OK
                    , MessageBoxImage.Error);

                return false;
            }

            if (File.Exists(Viewmodel.ShapefileFilename))
            {
                string msg = "Generation will delete the existing shapefile."
                           + "\n\nPress 'Yes' to continue; Press 'No' to abort";

                MessageBoxResult mbr = MessageBox.Show
                    (Application.Current.MainWindow
                    , msg
                    , "Are you sure?"
                    , MessageBoxButton.YesNo
                    , MessageBoxImage.Error);

                if (mbr == MessageBoxResult.No)
                    return false;
            }

            // Example: for C:\Data\roads.dbf this checks for C:\Data\roads.shp; if that file
            // exists, the chosen DBF may be that shapefile's own attribute table rather than a
            // surface feature file.
            string fname = System.IO.Path.GetFileNameWithoutExtension(Viewmodel.SurfaceFeatureFilename);
            string dir = System.IO.Path.GetDirectoryName(Viewmodel.SurfaceFeatureFilename);
            string shp = System.IO.Path.Combine(dir, fname + ".shp");

            if (File.Exists(shp))
            {
                string msg = "Surface feature DBF name is the same as an existing shapefile name."
                           + "\n\nSince shapefiles consist of 4 files including a DBF file,"
                           + "\nensure that the surface feature file name is really a surface feature file"
                           + "\nand is NOT a shapefile's DBF file"
                           + "\n\nPress 'Ok' to continue; Press 'Cancel' to abort";

                MessageBoxResult mbr = MessageBox.Show
                    (Application.Current.MainWindow
                    , msg
                    , "Are you sure?"
                    , MessageBoxButton.OKCancel
                    , MessageBoxImage.Error);

                // Only Cancel aborts; closing an OKCancel box with Escape also returns Cancel.
                if (mbr == MessageBoxResult.Cancel)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Writes the exception and then each inner exception, outermost first, as separate NLog
        /// error entries with type name, message and stack trace. It then has GdalTap6 log its
        /// runtime environment. It is also the callback given to GdalTap6.SetRuntimeEnvironment.
        /// </summary>
        public void ReportException(Exception ex)
        {
            var logger = LogManager.GetCurrentClassLogger();
            logger.Error("{0}: '{1}' {2}", ex.GetType().Name, ex.Message, ex.StackTrace);

            Exception inner = ex.InnerException;

            while (inner != null)
            {
                logger.Error("{0}: '{1}' {2}", inner.GetType().Name, inner.Message, inner.StackTrace);
                inner = inner.InnerException;
            }

            GdalTap6.LogRuntimeEnvironment();
        }
    }
}
