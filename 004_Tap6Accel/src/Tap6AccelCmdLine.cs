/*
 * Declares the command-line options as attributed properties that the Ookii.CommandLine parser
 * fills; each Description becomes usage text.
 */
using Ookii.CommandLine;
using System.ComponentModel;

namespace Tap6Accel
{
    class Tap6AccelCmdLine
    {
        /// <summary>
        /// The default of -1 fails the positive-id check in Tap6AccelModel.GetTaskFilename, so a
        /// real id must be supplied when a model takes its id from here.
        /// </summary>
        [Description("TAP6 task id (int)")]
        [CommandLineArgument(DefaultValue = -1)]
        public int TaskId { get; set; }

        /// <summary>
        /// Values are split on commas, so "3,7,12" gives three ids.
        /// </summary>
        [Description("Comma-separated list of 1 or more task ids (ints)")]
        [CommandLineArgument(ValueDescription = "Comma-separated list of 1 or more task ids (ints)")]
        [MultiValueSeparator(",")]
        public int[] TaskIdBatch { get; set; }

        /// <summary>
        /// The model requires this folder to exist and reads the task file from its WORK subfolder.
        /// It is also passed with Tap6User to load the software defaults.
        /// </summary>
        [Description("TAP6 installation folder (use quotes if path contains a space)")]
        [CommandLineArgument]
        public string Tap6InstallFolder { get; set; }

        [Description("Flag to produce CSV file")]
        [CommandLineArgument]
        public bool GenerateCsv { get; set; }

        [Description("Show usage")]
        [CommandLineArgument]
        public bool Help { get; set; }

        [CommandLineArgument]
        public bool Development { get; set; }

        [Description("TAP6 username")]
        [CommandLineArgument]
        public string Tap6User { get; set; }

        [Description("TAP6 license code")]
        [CommandLineArgument]
        public string Tap6License { get; set; }

        [Description("Flag to show dialog with run button for manual start (auto-run is default)")]
        [CommandLineArgument]
        public bool ManualStart { get; set; }

        [Description("Flag to copy existing T6 files before overwriting them (default DOES NOT back up the files)")]
        [CommandLineArgument]
        public bool SafeOutput { get; set; }

        [CommandLineArgument]
        public bool JustMapper { get; set; }
    }
}
