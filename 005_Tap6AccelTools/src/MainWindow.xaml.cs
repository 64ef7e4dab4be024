/*
 * Main window that, once its XAML is loaded, fills its content host with a new
 * surface-feature-to-shapefile view as the tool it shows.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using Tap6AccelTools.SurfaceFeatureToShapefile;

namespace Tap6AccelTools
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();

            TheContent.Content = new SurfaceFeatureToShapefileView();
        }
    }
}
