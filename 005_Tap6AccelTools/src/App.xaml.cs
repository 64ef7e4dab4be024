using System.Windows;

namespace Tap6AccelTools
{
    public partial class App : Application
    {
    }
}
