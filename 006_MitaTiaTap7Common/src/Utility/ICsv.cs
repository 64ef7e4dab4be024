namespace MitaTia.Tap7.Common.Utility {
    /// <summary>
    /// This interface will allow validation that a class is able to write Csv's
    /// </summary>
    public interface ICsv {
        /// <summary>
        /// Return a string of the Csv values that belong to this class
        /// </summary>
        /// <returns>A string of comma seperated values</returns>
        string GetCsv();

        /// <summary>
        /// Return a string of the column names corresponding to this classes GetCsv() columns
        /// </summary>
        /// <returns>a string of comma seperated column names</returns>
        string GetCsvHeader();
    }
}
