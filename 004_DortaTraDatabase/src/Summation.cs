/*
 * Adds up raw counts per channel until the sampled volume reaches a target volume, then reports
 * their sum. For each channel, Add keeps a list of counts, a running volume in cubic meters and
 * the last timestamp, and it converts the cubic-feet sample volume and the target volume to cubic
 * meters before comparing them. In block mode the list and the running total are emptied after
 * each sum. In rolling mode the oldest count is dropped after each sum, so every later reading
 * reports a sum over a fixed window. Changing the target volume, its unit or the sample volume
 * resets all channels under the same lock that Add uses.
 */
using System;
using System.Collections.Generic;
using System.Text;
using DortaTra.Database.DataSets;
using DortaTra.DataStructures.DataSets;

namespace DortaTra.Database
{
    public class Summation
    {
        public enum SummationType
        {
            Rolling,
            Block,
        }

        private object bufferLock = new object();
        private double m_VolumeToCheck;
        private Units m_VolumeToCheckUnit;
        private double sampleVolume;

        private SummationType m_SumType;
        private int m_NumberOfChannels;

        private DateTime[] m_LastTimeStamp;
        private double[] m_TotalVolume;
        private List<int>[] m_RawData;

        /// <summary>
        /// Static, so the value is shared by all instances; it sizes the per-channel arrays only
        /// when an instance is constructed.
        /// </summary>
        private static int _MaxParticleChannels = 16;
        public static int MaxParticleChannels
        {
            get
            {
                return _MaxParticleChannels;
            }
            set
            {
                _MaxParticleChannels = value;
            }
        }

        public double VolumeToCheck
        {
            set
            {
                // A change of 0.001 or less is ignored; a larger change resets every channel,
                // because the old totals were measured against the previous target.
                if (Math.Abs(m_VolumeToCheck - value) > 0.001)
                {
                    m_VolumeToCheck = value;
                    ClearBuffer();
                }
            }

        }

        public Units VolumeToCheckUnit
        {
            set
            {
                // A new unit changes what the target means, so all channels are reset.
                if (!m_VolumeToCheckUnit.Equals(value))
                {
                    m_VolumeToCheckUnit = value;
                    ClearBuffer();
                }
            }

        }


        public double SampleVolume
        {
            set
            {
                // The stored value is in cubic feet as passed to Add and starts at zero, so the
                // first Add with a volume above 0.001 also triggers a reset, while the buffers are
                // still empty.
                if (Math.Abs(sampleVolume - value) > 0.001)
                {
                    sampleVolume = value;
                    ClearBuffer();
                }
            }

        }

        public SummationType SumType
        {
            set
            {
                // Unlike the other setters, this does not clear the buffers, so the counts and
                // totals already gathered carry over into the new mode.
                if (!m_SumType.Equals(value))
                {
                    m_SumType = value;
                }
            }

        }


        public Summation(SummationType sumType, int numberOfChannels, double volume, Units volumeUnit)
        {
            // The arrays have MaxParticleChannels + 1 slots, but only the first numberOfChannels
            // slots get a list in Init.
            m_LastTimeStamp = new DateTime[MaxParticleChannels + 1];
            m_TotalVolume = new Double[MaxParticleChannels + 1];
            m_RawData = new List<int>[MaxParticleChannels + 1];


            m_SumType = sumType;
            m_NumberOfChannels = numberOfChannels;
            m_VolumeToCheck = volume;
            m_VolumeToCheckUnit = volumeUnit;
            Init();
        }

        // use default settings
        public Summation()
        {
            m_LastTimeStamp = new DateTime[MaxParticleChannels + 1];
            m_TotalVolume = new Double[MaxParticleChannels + 1];
            m_RawData = new List<int>[MaxParticleChannels + 1];

            // The defaults are rolling mode, one channel (index 0) and a target of 1 cubic meter.
            m_SumType = SummationType.Rolling;
            m_NumberOfChannels = 1;
            m_VolumeToCheck = 1.0d;
            m_VolumeToCheckUnit = DortaTra.DataStructures.DataSets.UnitTypes.MetersCubed;
            Init();

        }

        /// <summary>
        /// Resets only indices 0 to m_NumberOfChannels - 1; higher slots keep a null list, which
        /// Add rejects.
        /// </summary>
        private void Init()
        {
            for (int i = 0; i <= (m_NumberOfChannels - 1); i++)
            {
                m_RawData[i] = new List<int>();
                m_TotalVolume[i] = 0.0d;
                m_LastTimeStamp[i] = DateTime.MinValue;
            }
        }

        // Must be True/False value
        public bool Add(int channelIndex, int rawCount, double sampleVolumeInCubicFeet, DateTime timeStamp, ref int sum)
        {

            // Need the channel index within range
            if ((channelIndex < 0) || (channelIndex >= MaxParticleChannels))
            {
                // An index outside 0 to MaxParticleChannels - 1 is rejected with sum 0 and nothing
                // is stored.
                sum = 0;
                return false;
            }

            // A channel beyond m_NumberOfChannels has no list and is rejected in the same way.
            if (m_RawData[channelIndex] == null)
            {
                sum = 0;
                return false;
            }

            // DateTime.MinValue marks a channel with no reading yet, so its first reading is
            // accepted whatever its time.
            if (m_LastTimeStamp[channelIndex] > DateTime.MinValue)
            {

                // last time stamp must be older than this one
                if ((timeStamp - m_LastTimeStamp[channelIndex]).TotalSeconds <= 0.0d)
                {
                    // A timestamp equal to or older than the last one is refused, and the reading
                    // is dropped.
                    sum = 0;
                    return false;
                }
            }


            double sampleVolumeInMeters = UnitServices.Convert(sampleVolumeInCubicFeet, UnitTypes.FeetCubed, UnitTypes.MetersCubed);
            double volumeToCheckInMeters = UnitServices.Convert(m_VolumeToCheck, m_VolumeToCheckUnit, UnitTypes.MetersCubed);

            // If the volume differs from the last one by more than 0.001, every channel is reset
            // here, before this reading is stored.
            SampleVolume = sampleVolumeInCubicFeet;

            // The same lock is taken by ClearBuffer, so a reset cannot run in the middle of a list
            // or total update.
            lock (bufferLock)
            {
                // Update time stamp with current entry
                m_LastTimeStamp[channelIndex] = timeStamp;

                switch (m_SumType)
                {
                    // Example with a target of 1 m³ and 0.3 m³ samples: calls 1 to 3 store counts
                    // and bring the total to 0.9; call 4 gives 1.2, which is at least 1, so four
                    // counts are summed and the channel starts empty again.
                    case SummationType.Block:
                        // Have we reached the VolumeToCheck?
                        if ((m_TotalVolume[channelIndex] + sampleVolumeInMeters) >= volumeToCheckInMeters)
                        {
                            // Yes, so add this reading
                            m_RawData[channelIndex].Add(rawCount);
                            // Do the sum
                            sum = DoSum(channelIndex);
                            // Clear out for next set
                            m_RawData[channelIndex].Clear();
                            // Reset the total for next set
                            m_TotalVolume[channelIndex] = 0.0d;
                            // The reading that reaches the target is part of the sum, but its
                            // volume is not added to the total that was just reset.
                            return true;
                        }
                        else
                        {
                            m_RawData[channelIndex].Add(rawCount);
                            m_TotalVolume[channelIndex] += sampleVolumeInMeters;
                            sum = 0;
                            return false;
                        }
                    // Same example in rolling mode: call 4 sums four counts and drops the first.
                    // The total stays at 0.9, so call 5 and every later call with the same volume
                    // also sum the last four counts.
                    case SummationType.Rolling:
                        // Have we reached the VolumeToCheck?
                        if ((m_TotalVolume[channelIndex] + sampleVolumeInMeters) >= volumeToCheckInMeters)
                        {
                            // Yes, so add this reading
                            m_RawData[channelIndex].Add(rawCount);
                            // Do the sum
                            sum = DoSum(channelIndex);
                            // Remove the first item
                            m_RawData[channelIndex].RemoveAt(0);
                            // The running total is left unchanged here, which is what keeps every
                            // later reading above the threshold.
                            return true;
                        }
                        else
                        {
                            m_TotalVolume[channelIndex] += sampleVolumeInMeters;
                            m_RawData[channelIndex].Add(rawCount);
                            sum = 0;
                            return false;
                        }
                }
            }

            // Reached only if m_SumType holds a value other than the two enum members.
            return false;
        }

        /// <summary>
        /// Adds every stored count for the channel and returns zero for an index out of range.
        /// </summary>
        private int DoSum(int channelIndex)
        {

            // Need the channel index within range
            if ((channelIndex < 0) || (channelIndex >= MaxParticleChannels))
            {
                return 0;
            }

            int count = 0;

            foreach (int value in m_RawData[channelIndex])
            {
                count += Convert.ToInt32(value);
            }

            return count;
        }

        /// <summary>
        /// Under the lock, Init empties the lists and totals and sets the timestamps back to
        /// MinValue, so the next reading on any channel is accepted whatever its time.
        /// </summary>
        private void ClearBuffer()
        {
            lock (bufferLock)
            {
                Init();
            }
        }


    }
}
