/*
 * Main window that creates the view model on the UI dispatcher and logs through NLog any exception
 * during startup or later, including every inner exception.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using NLog;
using System.Windows.Threading;

namespace Tap6Accel
{
	/// <summary>
	/// Interaction logic for MainWindow.xaml
	/// </summary>
	public partial class MainWindow : Window
	{
		public MainWindow()
		{
			// Subscribed before anything else, so unhandled exceptions on any thread, even after
			// construction, reach the logger.
			AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
			try
			{
			InitializeComponent();
			var model = new Tap6AccelViewModel(this.Dispatcher);
			DataContext = model;
			}
			catch (Exception ex)
			{
				// A failed construction is only logged: the constructor returns normally and
				// DataContext may be left unset.
				System.Diagnostics.Trace.WriteLine("Tap6Accel.MainWindow Unhandled Exception");
				TraceException(ex);
			}
		}

		private void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
		{
			Exception ex = (Exception)e.ExceptionObject;
			System.Diagnostics.Trace.WriteLine("Tap6Accel.MainWindow.CurrentDomain_UnhandledException Unhandled Exception");
			TraceException(ex);
		}


		private void TraceException(Exception ex)
		{
			Logger logger = LogManager.GetCurrentClassLogger();
			logger.Error("{0}: '{1}' {2}", ex.GetType().Name, ex.Message, ex.StackTrace);
			// Walks the InnerException chain outermost first, logging each exception's type,
			// message and stack trace.
			for (Exception inner = ex.InnerException; inner != null; inner = inner.InnerException)
			{
				logger.Error("{0}: '{1}' {2}", inner.GetType().Name, inner.Message, inner.StackTrace);
			}
		}

		private void _progress_MouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			MessageBox.Show("double click");
		}
	}
}
