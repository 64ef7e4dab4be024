/*
 * Maps land-use codes to a loss in dB through a 256-slot array indexed by the byte code, so every
 * byte value has an entry. Codes missing from the input read as 0.0, and for duplicate keys the
 * last value wins.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility;


namespace MitaTia.Tap7.Study
{
    public class LulcLossTable : ILulcLossTable
    {
        public LulcLossTable (IEnumerable<KeyValuePair<byte,double>> lossTable)
        {
            _lossTable = new double[256];

            foreach (var entry in lossTable)
            {
                _lossTable[entry.Key] = entry.Value;
            }
        }


        public double LookupLoss_dB (byte nlcdLulcCode)
        {
            return _lossTable[nlcdLulcCode];
        }

        /// <summary>
        /// Gives all 256 codes the same loss.
        /// </summary>
        public static LulcLossTable CreateSingleValueTable (double loss_dB)
        {
            var table = new Dictionary<byte, double>(256);

            for (int i = 0; i <= 255; i++)
            {
                table[(byte) i] = loss_dB;
            }

            return new LulcLossTable(table);
        }

        private readonly double[] _lossTable;
    }
}
