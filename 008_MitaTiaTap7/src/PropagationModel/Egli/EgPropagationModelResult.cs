using System;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using MitaTia.Tap7.Common.Utility;
using System.Globalization;

namespace MitaTia.Tap7.PropagationModel.Egli {
  /// <summary>
  /// Represents a Eg prediction result.
  /// </summary>
  internal class EgPropagationModelResult : IPropagationModelResult, ICsv {
    /// <summary>
    /// Column order must match the order of the fields written by GetCsv.
    /// </summary>
    const string CsvHeader = "Loss (dB),Error Number,Is Error,Error Message";

    #region CTOR
    /// <summary>
    /// Initializes a new instance of the <see cref="EgPropagationModelResult"/> class.
    /// </summary>
    public EgPropagationModelResult() {
      Value = 0;
      IsError = false;
      ErrorMessage = string.Empty;
      ErrorNum = 0;
    }
    #endregion

    #region IPropagationModelResult Members
    /// <summary>
    /// Gets the value (dB loss).
    /// </summary>
    /// <value>The value.</value>
    public double Value { get; internal set; }
    /// <summary>
    /// Gets a value indicating whether the model resulted in an error condition.
    /// </summary>
    /// <value><c>true</c> if this instance is error; otherwise, <c>false</c>.</value>
    public bool IsError { get; internal set; }
    /// <summary>
    /// Gets the error message.
    /// </summary>
    /// <value>The error message.</value>
    public string ErrorMessage { get; internal set; }
    /// <summary>
    /// Gets the error number.
    /// </summary>
    /// <value>The error num.</value>
    public int ErrorNum { get; internal set; }
    #endregion

    #region Implementation of ICsv
    public string GetCsvHeader() {
      return CsvHeader;
    }
    /// <summary>
    /// Retrieves the data portion of .csv formatted text for inclusion in a file.
    /// </summary>
    /// <returns>The .csv content</returns>
    public string GetCsv() {
      var sb = new StringBuilder();
      // Invariant culture keeps numbers comma-safe. ErrorMessage is written unquoted, so a message
      // containing a comma adds columns.
      sb.AppendFormat( CultureInfo.InvariantCulture, "{0},{1},{2},{3}", Value, ErrorNum, IsError, ErrorMessage );
      return sb.ToString( );
    }


    #endregion

    #region Overrides of Object
    public override string ToString() {
      var sb = new StringBuilder();
      // Placeholder {3} is ErrorNum even though the arguments list IsError, ErrorMessage, ErrorNum
      // in that order.
      sb.AppendFormat( CultureInfo.InvariantCulture, "EgPropagationModelResult: loss={0} dB, error num={3}, is error={1}, error msg={2}", Value, IsError, ErrorMessage, ErrorNum );
      return sb.ToString( );
    }
    #endregion

    #region IPropagationModelResult Members

    /// <summary>
    /// Gets a value indicating whether this result is a value of propagation loss (in dB), or possibly another type of
    /// value, such as absolute signal strength in dBm. This value is only meaningful when <see cref="IsError"/> is false.
    /// </summary>
    /// <value>
    /// 	<c>true</c> if this instance is value loss_db; otherwise, <c>false</c>.
    /// </value>
    public bool IsValueLoss_dB {
      get { return true; }
    }

    #endregion
  }
}
