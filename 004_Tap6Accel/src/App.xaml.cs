using System.Windows;

namespace Tap6Accel {
	/// <summary>
	/// Application 
	/// </summary>
	public partial class App : Application
	{
	}
}
