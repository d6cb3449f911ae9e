/*
 * Decides whether a data type may be exported by checking its type string against per-kind enable
 * switches held in PropertyManager. The one-argument overload passes the type's own TypeString to
 * the string overload, which does all the work.
 */
using DortaTra.Database.Properties;
using DortaTra.DataStructures.DataSets;

namespace DortaTra.Database.Extensions
{
    public static class DataTypeExtensions
    {
        /// <summary>
        /// Returns true if user has allowed this data type to be exported. (v7.18.8 added IAQ)
        /// </summary>
        public static bool IsUserEnable(this DataType dataSet)
        {
            return IsUserEnable(dataSet, dataSet.TypeString);
        }

        /// <summary>
        /// Returns true if user has allowed a particular data type to be exported. (v7.18.8 added IAQ)
        /// </summary>
        public static bool IsUserEnable(this DataType dataSet, string sType)
        {
            bool bPCountExFlag = false;
            bool bPCountNormFlag = false;
            bool bPCountDiffFlag = false;
            bool bPCountSumFlag = false;
            bool bPCountIAQFlag = false;

            // A null type string is treated as enabled without reading any properties.
            if (sType == null)
            {
                return true;
            }

            sType = sType.Trim();

            // Perform checks
            bPCountExFlag = System.Int32.Parse(PropertyManager.Get("dataset_cumulative_counts_enable", "1")) != 0;
            bPCountNormFlag = System.Int32.Parse(PropertyManager.Get("dataset_normalized_counts_enable", "0")) != 0;
            bPCountDiffFlag = System.Int32.Parse(PropertyManager.Get("dataset_differential_counts_enable", "0")) != 0;
            bPCountSumFlag = System.Int32.Parse(PropertyManager.Get("dataset_summation_counts_enable", "0")) != 0;
            bPCountIAQFlag = System.Int32.Parse(PropertyManager.Get("dataset_IAQ_counts_enable", "0")) != 0;

            // The kind checks are independent: a type that no kind test recognises returns true,
            // and a type caught by any kind whose switch is off returns false.
            if (DataType.IsParticleCount(sType) && !bPCountExFlag)
            {
                return false;
            }
            if (DataType.IsNormalizedParticleCount(sType) && !bPCountNormFlag)
            {
                return false;
            }
            if (DataType.IsDifferentialParticleCount(sType) && !bPCountDiffFlag)
            {
                return false;
            }
            if (DataType.IsIAQMassConcentration(sType) && !bPCountIAQFlag)
            {
                return false;
            }
            if (DataType.IsSummationParticleCount(sType) && !bPCountSumFlag)
            {
                return false;
            }
            return true;
        }
    }
}
