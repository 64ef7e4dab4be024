using System;
using NLog;


namespace MitaTia.Tap7.Tap6Compatibility
{
	/// <summary>
	/// One business reason for creating this class is the Tap6 study Tile component that was originally written in FORTRAN
	/// called another FORTRAN component and set environment variables that the other component used to get runtime parameters.
	/// In C#, we have to also perform the set environment variable call to keep this calculation engine running properly.
	/// </summary>
	public sealed class WindowsEnvironment
	{
		/// <summary>
		/// Logs the name and value first and then sets it for this process, where the legacy engine
		/// reads its runtime parameters.
		/// </summary>
		public static void SetEnvironmentVariable(string envVar, string value)
		{
			LogManager.GetCurrentClassLogger().Info("set environment variable |{0}| = |{1}|", envVar, value);
			System.Environment.SetEnvironmentVariable(envVar, value);
		}


		/// <summary>
		/// A null result from the lookup is logged as "not found" rather than as an empty value.
		/// </summary>
		public static void LogEnvironmentVariable(string envVar)
		{
			string value = System.Environment.GetEnvironmentVariable(envVar);
			if (value == null)
				value = "environment variable not found";

            LogManager.GetCurrentClassLogger().Info("show environment variable |{0}| = |{1}|", envVar, value);
		}
	}
}
