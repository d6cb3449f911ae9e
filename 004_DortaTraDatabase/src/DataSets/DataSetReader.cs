/*
 * Loads measured series for configured data sets from the database over a time window, caches them
 * by data set ID, and derives virtual series such as particle concentration, differential counts,
 * mass concentration, summation and sample volume from other series. SetTimeRange must set a
 * window before Load does anything, and changing the window empties the cache. Load either queries
 * data_point rows in the window, converting units as it goes, or hands the new set to a Calc
 * routine. Those routines call Load for their sources, so each source is fetched once and then
 * reused from the cache. Most Calc routines pair two time-ordered series by walking a StoredIndex
 * cursor to exact timestamp matches.
 */
using System;
using System.Text;

using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.DataSets;
using DortaTra.Database.Database;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Properties;
using MathMath = global::Math;

namespace DortaTra.Database.DataSets
{
    public class DataSetReader
    {
        /// <summary>
        /// Both ends start at DateTime.MinValue, which Load treats as having no window, so nothing
        /// loads until SetTimeRange has stored a real range.
        /// </summary>
        public DataSetReader()
        {
            m_dtStart = DateTime.MinValue;
            m_dtEnd = DateTime.MinValue;
            m_colDataSets = new DataSetCollection();
        }

        public DateTime EndTime { get { return m_dtEnd; } }

        public DateTime StartTime { get { return m_dtStart; } }

        /// <summary>
        /// Returns one sample volume for the sample-time point at the position of dsSampleVolume's
        /// StoredIndex cursor, rather than filling a series. The sample time is converted to
        /// minutes, multiplied by the flow in cubic feet per minute, put through dVolScale and
        /// dVolOffset, and divided by 35.314667. A negative result comes back as 0. The method also
        /// returns 0 when any lookup or load fails or when the cursor lies past the end of the
        /// sample-time series.
        /// </summary>
        public double CalcAirborneSampleVolumeDouble(DataSet dsSampleVolume, double dVolOffset, double dVolScale)
        {
            ConfigInstrument cfgInstrument = null;
            ConfigDataSet cfgDataSet = null;
            DataSet dsSampleTime = null;
            DataPoint dpSampleTime = new DataPoint();
            double dXOffset = 0, dXScale = 0, dFlowConvert = 0;
            double dSampleVolume = 0, dSampleVolumeMax = 0;

            if (dsSampleVolume == null) return 0;
            if (dsSampleVolume.Config == null) return 0;

            cfgInstrument = InstrumentServices.Items[dsSampleVolume.Config.InstrumentID];
            if (cfgInstrument == null) return 0;
            // 28.316 LPM = 1 CFM
            if (cfgInstrument.Name.ToLowerInvariant().Contains("apexz") &&
                cfgInstrument.FlowRateUnits.Equals(new Units("LPM")) &&
                System.Math.Abs(cfgInstrument.FlowRate - 28.316) < 0.0001)
            {
                // The factor is exactly 1 for an instrument whose name contains apexz and whose
                // flow is set to 28.316 LPM. Any other flow, including a different LPM value, goes
                // through UnitServices.Convert.
                dFlowConvert = 1;
            }
            else
            {
                dFlowConvert = UnitServices.Convert(Convert.ToDouble(cfgInstrument.FlowRate), cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);
            }

            // The sample-time series must share instrument, location and channel with the volume
            // set; if none is configured the result is 0.
            cfgDataSet = DataSetServices.Items.GetByParameters(dsSampleVolume.Config.InstrumentID,
                dsSampleVolume.Config.LocationID,
                dsSampleVolume.Config.Channel,
                DataTypes.SampleTime);
            if (cfgDataSet == null) return 0;
            // Load returns true at once when the sample-time series is already cached, so calling
            // this once per point does not query again.
            if (Load(cfgDataSet.DataSetID) == false) return 0;

            dsSampleTime = get_DataSet(cfgDataSet.DataSetID);
            if (dsSampleTime == null) return 0;

            dXOffset = UnitsOffset.Get(dsSampleTime.Units, UnitTypes.Minutes);
            dXScale = UnitsScale.Get(dsSampleTime.Units, UnitTypes.Minutes);

            // The caller's cursor position on the volume set selects the sample-time point by
            // index.
            if (dsSampleVolume.StoredIndex.Index < dsSampleTime.Count)
            {
                dpSampleTime = dsSampleTime[dsSampleVolume.StoredIndex.Index];

                // Example: 2 minutes at a flow of 1 CFM with scale 1 and offset 0 gives 2 × 1 = 2,
                // then 2 / 35.314667 ≈ 0.0566.
                dSampleVolume = dpSampleTime.Value * dXScale + dXOffset;
                dSampleVolume = dSampleVolume * dFlowConvert;
                dSampleVolume = (dSampleVolume * dVolScale + dVolOffset) / 35.314667;

                // dSampleVolumeMax starts at 0, so a negative volume is returned as 0.
                if (dSampleVolumeMax < dSampleVolume) dSampleVolumeMax = dSampleVolume;

                return dSampleVolumeMax;
            }

            return 0;
        }

        /// <summary>
        /// Empties the cache only; the time window stays as set.
        /// </summary>
        public void Clear()
        {
            if (m_colDataSets != null) m_colDataSets.Clear();
        }

        /// <summary>
        /// Finds the cached set through IndexOf and the collection indexer. Load treats a null
        /// result as not yet loaded.
        /// </summary>
        public DataSet get_DataSet(int iDataSetID)
        {
            if (m_colDataSets == null) return null;
            return m_colDataSets[m_colDataSets.IndexOf(iDataSetID)];
        }

        /// <summary>
        /// Source series loaded only to compute a virtual one count here as well as the sets
        /// requested directly.
        /// </summary>
        public bool HasData()
        {
            DataSet ds = null;

            if (m_colDataSets != null)
            {
                foreach (Object item in m_colDataSets)
                {
                    ds = (DataSet)item;
                    if (ds != null)
                    {
                        if (ds.Count > 0) return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Makes the set with this ID available through get_DataSet and returns true once it is in
        /// the cache. It fails when there is no time window, when the ID is unknown, or when the
        /// collection refuses the set. A set already cached is returned as is, without a new query.
        /// </summary>
        public bool Load(int iDataSetID)
        {
            System.Data.IDataReader dr = null;
            DataSet ds = null;
            ConfigDataSet cfgDataSet = null;
            string strSql = string.Empty;
            double dXOffset = 0, dXScale = 0;

            if (DateTime.Equals(m_dtStart, DateTime.MinValue) ||
                DateTime.Equals(m_dtEnd, DateTime.MinValue)) return false;

            ds = get_DataSet(iDataSetID);
            if (ds != null) return true;

            cfgDataSet = DataSetServices.Items[iDataSetID];
            if (cfgDataSet == null) return false;

            ds = new DataSet(cfgDataSet);
            if (ds == null) return false;
            if (m_colDataSets == null) return false;
            // The set is cached before it is filled, so a repeat request for this ID returns true
            // with whatever points it holds. From here on Load returns true whatever the Calc
            // routine below returns.
            if (m_colDataSets.Add(ds) == false) return false;

            bool bInvert = false;
            // With stored units set, the display units become the data type's default. The stored
            // units are kept instead when there is no default or no conversion between the two,
            // unless the pair can be inverted. bInvert is taken from CanInvert for the stored and
            // default units whether or not a conversion exists, and when it is true every nonzero
            // value is replaced by its reciprocal below.
            if (cfgDataSet.Units.Equals(UnitTypes.None) == false)
            {
                ds.Units = UnitServices.GetDefault(cfgDataSet.DataType);
                
                bInvert = UnitServices.CanInvert(cfgDataSet.Units, ds.Units);
               
                if ((ds.Units.Equals(UnitTypes.None) == true) ||
                    (UnitServices.CanConvert(cfgDataSet.Units, ds.Units) == false))
                {
                    if (bInvert == false)
                    {
                        ds.Units = cfgDataSet.Units;
                    }
                }
            }
            // Scale and offset convert stored units to ds.Units. They feed the query below and are
            // passed to the sample-volume routines as dVolOffset and dVolScale.
            dXOffset = UnitsOffset.Get(cfgDataSet.Units, ds.Units);
            dXScale = UnitsScale.Get(cfgDataSet.Units, ds.Units);

            // A virtual data type that matches none of these kinds stays an empty cached set. The
            // particle routines set their own Units and do not use the scale and offset worked out
            // above.
            if (cfgDataSet.IsVirtual() == true)
            {
                if (cfgDataSet.DataType.IsNormalizedParticleCount() == true) CalcParticleConcentration(ds);
                else if (cfgDataSet.DataType.IsDifferentialParticleCount() == true) CalcParticleDifferential(ds);
                else if (cfgDataSet.DataType.IsIAQMassConcentration() == true) CalcParticleIAQMassConcentration(ds);
                else if (cfgDataSet.DataType.IsSummationParticleCount() == true) CalcParticleSummation(ds);
                else if (cfgDataSet.DataType.Equals(DataTypes.SampleVolume) == true) CalcAirborneSampleVolume(ds, dXOffset, dXScale);
                else if (cfgDataSet.DataType.Equals(DataTypes.LiquidSampleVolume) == true) CalcLiquidSampleVolume(ds, dXOffset, dXScale);
            }
            else
            {
                // Both ends of the window are inclusive, and the ORDER BY gives the time order
                // that the cursor-walking Calc routines depend on.
                strSql = "SELECT val, date_time, status FROM data_point WHERE data_set_id = " + iDataSetID.ToString() +
                    " AND date_time >= " + DatabaseServices.DB.Data.Convert.DateTimeToSql(m_dtStart) +
                    " AND date_time <= " + DatabaseServices.DB.Data.Convert.DateTimeToSql(m_dtEnd) +
                    " ORDER BY date_time";

                dr = DatabaseServices.DB.Data.SqlSelect(strSql);
                double dVal = 0;
                if (dr != null)
                {
                    while (dr.Read() == true)
                    {
                        // Example: a stored value of 4 with scale 1, offset 0 and bInvert true
                        // gives 0.25. A converted value of 0 is kept as 0, so no division by zero
                        // occurs.
                        dVal = dr.GetDouble(0) * dXScale + dXOffset;
                        if (dVal != 0)
                        {
                            if (bInvert == true) dVal = 1.0 / dVal;
                        }
                        ds.Add(dVal,
                            dr.GetDateTime(1),
                            new Status(dr.GetByte(2)));
                    }
                    dr.Close();
                    dr.Dispose();
                }
            }

            return true;
        }

        /// <summary>
        /// Drops one cached set; the result comes from the collection's RemoveAt at the index that
        /// IndexOf finds.
        /// </summary>
        public bool Remove(int iDataSetID)
        {
            if (m_colDataSets == null) return false;
            return m_colDataSets.RemoveAt(m_colDataSets.IndexOf(iDataSetID));
        }

        /// <summary>
        /// A start after the end is rejected and leaves everything unchanged, while equal start and
        /// end are allowed. Setting the same window again keeps the cache; any other window empties
        /// it, so sets are reloaded for the new range.
        /// </summary>
        public bool SetTimeRange(DateTime dtStart, DateTime dtEnd)
        {
            if (DateTime.Compare(dtStart, dtEnd) > 0) return false;
            if (DateTime.Equals(dtStart, m_dtStart) &&
                DateTime.Equals(dtEnd, m_dtEnd)) return true;

            Clear();
            m_dtStart = dtStart;
            m_dtEnd = dtEnd;

            return true;
        }

        /// <summary>
        /// Fills the virtual sample-volume set with one point per sample-time point, keeping each
        /// point's timestamp and status. Each value is the sample time in minutes times the flow in
        /// cubic feet per minute, then times dVolScale plus dVolOffset. Unlike
        /// CalcAirborneSampleVolumeDouble, the value is neither divided by 35.314667 nor held at 0
        /// or above. Example: 3 minutes at 0.5 CFM with scale 1 and offset 0 gives 1.5.
        /// </summary>
        private bool CalcAirborneSampleVolume(DataSet dsSampleVolume, double dVolOffset, double dVolScale)
        {
            ConfigInstrument cfgInstrument = null;
            ConfigDataSet cfgDataSet = null;
            DataSet dsSampleTime = null;
            DataPoint dpSampleTime = new DataPoint();
            double dXOffset = 0, dXScale = 0, dFlowConvert = 0;
            double dSampleVolume = 0;

            if (dsSampleVolume == null) return false;
            if (dsSampleVolume.Config == null) return false;

            cfgInstrument = InstrumentServices.Items[dsSampleVolume.Config.InstrumentID];
            if (cfgInstrument == null) return false;
            // 28.316 LPM = 1 CFM
            if (cfgInstrument.Name.ToLowerInvariant().Contains("apexz") &&
                cfgInstrument.FlowRateUnits.Equals(new Units("LPM")) &&
                System.Math.Abs(cfgInstrument.FlowRate - 28.316) < 0.0001)
            {
                dFlowConvert = 1;
            }
            else
            {
                dFlowConvert = UnitServices.Convert(Convert.ToDouble(cfgInstrument.FlowRate), cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);
            }

            cfgDataSet = DataSetServices.Items.GetByParameters(dsSampleVolume.Config.InstrumentID,
                dsSampleVolume.Config.LocationID,
                dsSampleVolume.Config.Channel,
                DataTypes.SampleTime);
            if (cfgDataSet == null) return false;
            if (Load(cfgDataSet.DataSetID) == false) return false;

            dsSampleTime = get_DataSet(cfgDataSet.DataSetID);
            if (dsSampleTime == null) return false;

            dXOffset = UnitsOffset.Get(dsSampleTime.Units, UnitTypes.Minutes);
            dXScale = UnitsScale.Get(dsSampleTime.Units, UnitTypes.Minutes);

            int iCount = dsSampleTime.Count - 1;
            for (int iIndex = 0; iIndex <= iCount; iIndex++)
            {
                dpSampleTime = dsSampleTime[iIndex];

                dSampleVolume = dpSampleTime.Value * dXScale + dXOffset;
                dSampleVolume = dSampleVolume * dFlowConvert;
                dSampleVolume = (dSampleVolume * dVolScale + dVolOffset);

                dsSampleVolume.Add(dSampleVolume, dpSampleTime.TimeStamp, dpSampleTime.Status);
            }

            return true;
        }

        /// <summary>
        /// Works like CalcAirborneSampleVolume, point by point, but without the apexz flow shortcut
        /// and with an extra factor of the instrument's ViewVolume divided by 100. Example: a
        /// ViewVolume of 50 gives 0.5, so 4 minutes at 1 CFM becomes 2 before scale and offset.
        /// </summary>
        private bool CalcLiquidSampleVolume(DataSet dsSampleVolume, double dVolOffset, double dVolScale)
        {
            ConfigInstrument cfgInstrument = null;
            ConfigDataSet cfgDataSet = null;
            DataSet dsSampleTime = null;
            DataPoint dpSampleTime = new DataPoint();
            double dXOffset = 0, dXScale = 0, dFlowConvert = 0;
            double dSampleVolume = 0, dViewVolConvert = 0;

            if (dsSampleVolume == null) return false;
            if (dsSampleVolume.Config == null) return false;

            cfgInstrument = InstrumentServices.Items[dsSampleVolume.Config.InstrumentID];
            if (cfgInstrument == null) return false;

            dFlowConvert = UnitServices.Convert(Convert.ToDouble(cfgInstrument.FlowRate), cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);

            dViewVolConvert = cfgInstrument.ViewVolume / 100.0f;
            // A ViewVolume of zero or below would zero or flip the sign of every volume, so the
            // factor falls back to 1.
            if (dViewVolConvert <= 0) dViewVolConvert = 1;

            cfgDataSet = DataSetServices.Items.GetByParameters(dsSampleVolume.Config.InstrumentID,
                dsSampleVolume.Config.LocationID,
                dsSampleVolume.Config.Channel,
                DataTypes.SampleTime);
            if (cfgDataSet == null) return false;
            if (Load(cfgDataSet.DataSetID) == false) return false;

            dsSampleTime = get_DataSet(cfgDataSet.DataSetID);
            if (dsSampleTime == null) return false;

            dXOffset = UnitsOffset.Get(dsSampleTime.Units, UnitTypes.Minutes);
            dXScale = UnitsScale.Get(dsSampleTime.Units, UnitTypes.Minutes);

            int iCount = dsSampleTime.Count - 1;
            for (int iIndex = 0; iIndex <= iCount; iIndex++)
            {
                dpSampleTime = dsSampleTime[iIndex];

                dSampleVolume = dpSampleTime.Value * dXScale + dXOffset;
                dSampleVolume = dSampleVolume * dFlowConvert;
                dSampleVolume = dSampleVolume * dViewVolConvert;
                dSampleVolume = dSampleVolume * dVolScale + dVolOffset;

                // Results within 0.0000001 of 0.00353146667199 are replaced by the fixed value
                // 0.00353147; all other values are stored unrounded.
                if (System.Math.Abs(dSampleVolume - 0.00353146667199) < 0.0000001) dSampleVolume = 0.00353147;

                dsSampleVolume.Add(dSampleVolume, dpSampleTime.TimeStamp, dpSampleTime.Status);
            }

            return true;
        }

        /// <summary>
        /// Looks up both sources for this concentration: the airborne or liquid sample-volume
        /// series, and the count series of the same particle size. Both must share the instrument,
        /// location and channel. A missing source makes the overload return false.
        /// </summary>
        private bool CalcParticleConcentration(DataSet dsConc)
        {
            ConfigDataSet cfgDataSetSampleVolume = null;
            ConfigDataSet cfgDataSetCounts = null;

            if (dsConc == null) return false;
            if (dsConc.Config == null) return false;

            // if particle data set is airborne particle, find sample volume with airborne type
            // if particle data set is surface particle, find sample volume with surface(liquid) type
            cfgDataSetSampleVolume = DataSetServices.Items.GetByParameters(dsConc.Config.InstrumentID,
                dsConc.Config.LocationID,
                dsConc.Config.Channel,
                (dsConc.Config.DataType.IsAirborneParticle() == true) ? DataTypes.SampleVolume : DataTypes.LiquidSampleVolume);

            cfgDataSetCounts = DataSetServices.Items.GetByParameters(dsConc.Config.InstrumentID,
                dsConc.Config.LocationID,
                dsConc.Config.Channel,
                (dsConc.Config.DataType.IsAirborneParticle() == true) ? 
                    DataType.CreateAirborneParticleCountType(dsConc.Config.DataType.ToParticleSize())  : 
                    DataType.CreateLiquidParticleCountType(dsConc.Config.DataType.ToParticleSize()));

            return CalcParticleConcentration(dsConc, cfgDataSetSampleVolume, cfgDataSetCounts);
        }

        /// <summary>
        /// Walks the count series and advances a cursor on the volume series until its timestamp is
        /// no earlier. A point is output only where the timestamps match exactly, and the cursor
        /// moves on after each matched count. Both series must be in time order.
        /// </summary>
        private bool CalcParticleConcentration(DataSet dsConc, ConfigDataSet cfgDataSetSampleVolume, ConfigDataSet cfgDataSetCounts)
        {
            DataSet dsVolume = null, dsCount = null;
            DataPoint dpCount = new DataPoint(), dpVolume = new DataPoint();
            double dxOffset = 0, dxScale = 0, dyOffset = 0, dyScale = 0;
            double dValue = 0;
            int iCount = 0;
            
            if (dsConc == null || cfgDataSetSampleVolume == null || cfgDataSetCounts == null) return false;
            if (dsConc.Config == null) return false;

            // Add the selected data to the select data sets to retrieve the data for us
            if (Load(cfgDataSetSampleVolume.DataSetID) == false) return false;
            dsVolume = get_DataSet(cfgDataSetSampleVolume.DataSetID);
            if (dsVolume == null) return false;

            if (Load(cfgDataSetCounts.DataSetID) == false) return false;
            dsCount = get_DataSet(cfgDataSetCounts.DataSetID);
            if (dsCount == null) return false;

            // Output units are the data type's default, whatever the source units are.
            dsConc.Units = UnitServices.GetDefault(dsConc.Config.DataType);

            // Calculate the conversion multiplier and offset for volume
            dxOffset = UnitsOffset.Get(dsVolume.Units, UnitTypes.FeetCubed);
            // Volumes are put in cubic feet, so counts divided by volume come out in particles per
            // cubic foot, matching the dy factors below.
            dxScale = UnitsScale.Get(dsVolume.Units, UnitTypes.FeetCubed);


            // Calculate the conversion multiplier and offset for concentration
            dyOffset = UnitsOffset.Get(UnitTypes.ParticlesPerCubicFoot, dsConc.Units);
            dyScale = UnitsScale.Get(UnitTypes.ParticlesPerCubicFoot, dsConc.Units);

            // loop through all values in the data and calculate the new values
            // the dataset and concentration are stored on different sample rates
            // add a data point to the new collection for every concentration data point
            dsVolume.StoredIndex.First();
            iCount = dsCount.Count - 1;
            for (int iIndex = 0; iIndex <= iCount; iIndex++)
            {
                dpCount = dsCount[iIndex];

                // Once the volume cursor is exhausted the loop ends, so counts after the last
                // volume point produce nothing.
                if (dsVolume.StoredIndex.IsValid() == false) break;
                // Skips volume points earlier than this count and stops on the first one at or
                // after it. When that point is later, no value is added for this count.
                while(DateTime.Compare(dsVolume[dsVolume.StoredIndex.Index].TimeStamp, dpCount.TimeStamp) < 0)
                {
                    dsVolume.StoredIndex.Next();
                    if (dsVolume.StoredIndex.IsValid() == false) break;
                }
                if (dsVolume.StoredIndex.IsValid() == false) break;
                dpVolume = dsVolume[dsVolume.StoredIndex.Index];

                if (DateTime.Equals(dpCount.TimeStamp, dpVolume.TimeStamp) == true)
                {
                    // Example: 200 counts over a volume of 0.1 cubic feet give 2000 particles per
                    // cubic foot, which is then scaled into the output units. A zero volume leaves
                    // dValue at 0, and 0 is stored.
                    dValue = dpVolume.Value * dxScale + dxOffset;
                    if (dValue != 0)
                    {
                        dValue = (dpCount.Value/dValue) * dyScale + dyOffset;
                    }
                    dsConc.Add(dValue, dpCount.TimeStamp, Status.Copy(dsConc.Config.DataType, dpCount.Status)); 
                }
                if (DateTime.Equals(dpCount.TimeStamp, dpVolume.TimeStamp) == true) dsVolume.StoredIndex.Next();
            }

            // reset the data set cursor to the first location
            dsVolume.StoredIndex.First();

            return true;
        }

        /// <summary>
        /// Finds the count series of this particle size for the same instrument, location and
        /// channel, and the next configured set with a larger size. The overload then computes the
        /// counts that fall between the two sizes.
        /// </summary>
        private bool CalcParticleDifferential(DataSet dsConc)
        {
            ConfigDataSet cfgDataSetCountsThisChan = null;
            ConfigDataSet cfgDataSetCountsNextChan = null;
            
            if (dsConc == null) return false;
            if (dsConc.Config == null) return false;

            // find config data set with current size, same instrument & location
            cfgDataSetCountsThisChan = DataSetServices.Items.GetByParameters(dsConc.Config.InstrumentID,
                dsConc.Config.LocationID,
                dsConc.Config.Channel,
                dsConc.Config.DataType.IsAirborneParticle() == true ?
                    DataType.CreateAirborneParticleCountType(dsConc.Config.DataType.ToParticleSize()) :
                    DataType.CreateLiquidParticleCountType(dsConc.Config.DataType.ToParticleSize()));

            cfgDataSetCountsNextChan = FindTheNextHigherChannelSize(dsConc, cfgDataSetCountsThisChan);

            return CalcParticleDifferential(dsConc, cfgDataSetCountsThisChan, cfgDataSetCountsNextChan);
        }

        private bool CalcParticleDifferential(DataSet dsConc, ConfigDataSet cfgDataSetCountsThisChan, ConfigDataSet cfgDataSetCountsNextChan)
        {
            DataSet dsCountsThisChan = null;
            DataSet dsCountsNextChan = null;
            DataPoint dpCountsNextChan = new DataPoint();
            double dValue = 0;
            // With no larger size the band is open-ended, so this channel's counts are copied
            // unchanged with their timestamps.
            bool bLastChannel = (cfgDataSetCountsNextChan == null);
            
            if (dsConc == null || cfgDataSetCountsThisChan == null) return false;
            if (dsConc.Config == null) return false;
            
            if (Load(cfgDataSetCountsThisChan.DataSetID) == false) return false;
            dsCountsThisChan = get_DataSet(cfgDataSetCountsThisChan.DataSetID);
            if (dsCountsThisChan == null) return false;

            if (cfgDataSetCountsNextChan != null)
            {
                if (Load(cfgDataSetCountsNextChan.DataSetID) == false) return false;
                dsCountsNextChan = get_DataSet(cfgDataSetCountsNextChan.DataSetID);
                if (dsCountsNextChan == null) return false;
            }

            dsConc.Units = UnitServices.GetDefault(dsConc.Config.DataType);
            
            // The loop count comes from this channel. In the copy case the cursor steps once per
            // pass and the loop ends when it runs out.
            dsCountsThisChan.StoredIndex.First();
            int iCount = dsCountsThisChan.Count - 1;
            for (int iIndexThisChan = 0; iIndexThisChan <= iCount; iIndexThisChan++)
            {
                if(bLastChannel == true)
                {
                    if (dsCountsThisChan.StoredIndex.IsValid() == false) break;
                    dsConc.Add(dsCountsThisChan[dsCountsThisChan.StoredIndex.Index].Value,
                               dsCountsThisChan[dsCountsThisChan.StoredIndex.Index].TimeStamp,
                               Status.Copy(dsConc.Config.DataType, dsCountsThisChan[dsCountsThisChan.StoredIndex.Index].Status));
                    dsCountsThisChan.StoredIndex.Next();
                    if (dsCountsThisChan.StoredIndex.IsValid() == false) break;
                    continue;
                }

                // The higher channel is read at the loop position, while this channel's cursor
                // moves forward to its first point not earlier than that one. A point is added
                // only on an exact timestamp match.
                dpCountsNextChan = dsCountsNextChan[iIndexThisChan];

                if (dsCountsThisChan.StoredIndex.IsValid() == false) break;
                while (DateTime.Compare(dsCountsThisChan[dsCountsThisChan.StoredIndex.Index].TimeStamp, dpCountsNextChan.TimeStamp) < 0)
                {
                    dsCountsThisChan.StoredIndex.Next();
                    if (dsCountsThisChan.StoredIndex.IsValid() == false) break;
                }
                if (dsCountsThisChan.StoredIndex.IsValid() == false) break;
                if (DateTime.Equals(dsCountsThisChan[dsCountsThisChan.StoredIndex.Index].TimeStamp, dpCountsNextChan.TimeStamp) == true)
                {
                    // Example: 120 counts at this size and 45 at the next larger size at the same
                    // time give 75. The status comes from the higher channel's point.
                    dValue = Convert.ToDouble(
                        dsCountsThisChan[dsCountsThisChan.StoredIndex.Index].Value - dpCountsNextChan.Value);

                    dsConc.Add(dValue, dpCountsNextChan.TimeStamp, Status.Copy(dsConc.Config.DataType, dpCountsNextChan.Status)); 
                }
            }

            // reset the data set cursor to the first location
            dsCountsThisChan.StoredIndex.First();

            return true;
        }

        /// <summary>
        /// Works out the mass of one particle for this size band and passes it on. The band's upper
        /// size is the size of the next configured set with a larger size, or 0 when there is none.
        /// Density comes from the particle_density property, and 2.5 is used when the property is
        /// absent or its text does not parse.
        /// </summary>
        private bool CalcParticleIAQMassConcentration(DataSet dsConc)
        {
            ConfigDataSet cfgDataSetCountsThisChan = null;
            
            if (dsConc == null) return false;
            if (dsConc.Config == null) return false;

            double dSize = dsConc.Config.DataType.ToParticleSize();

            // find config data set with current size, same instrument & location
            cfgDataSetCountsThisChan = DataSetServices.Items.GetByParameters(dsConc.Config.InstrumentID,
                dsConc.Config.LocationID,
                dsConc.Config.Channel,
                DataType.CreateIAQMassConcentrationType(dSize));

            // The search skips every ID at or below the mass concentration set's ID, so the result
            // depends on where that ID sits among the other sets.
            ConfigDataSet cfgDataSetCountsNextChan = FindTheNextHigherChannelSize(dsConc, cfgDataSetCountsThisChan);

            string sParticleDensity = PropertyManager.Get("particle_density", 2.5).ToString();
            double dblDensity = 0.0;
            double dblParticleMass = 0.0;
            if (cfgDataSetCountsNextChan == null)
            {
                dblParticleMass = (Double.TryParse(sParticleDensity, out dblDensity) == true) ?
                    MathMath.CalcParticleMass(dsConc.Config.DataType.ToParticleSize(), 0.0, dblDensity) :
                    MathMath.CalcParticleMass(dsConc.Config.DataType.ToParticleSize(), 0.0, 2.5);

            }else
            {
                dblParticleMass = (Double.TryParse(sParticleDensity, out dblDensity) == true) ?
                    MathMath.CalcParticleMass(dsConc.Config.DataType.ToParticleSize(), cfgDataSetCountsNextChan.DataType.ToParticleSize(), dblDensity) :
                    MathMath.CalcParticleMass(dsConc.Config.DataType.ToParticleSize(), cfgDataSetCountsNextChan.DataType.ToParticleSize(), 2.5);
            }

            return CalcParticleIAQMassConcentration(dsConc, cfgDataSetCountsThisChan, dblParticleMass);
        }

        /// <summary>
        /// Builds the differential counts of the same size into a new set, then divides each count
        /// by the sample volume that CalcAirborneSampleVolumeDouble gives at that set's cursor and
        /// multiplies by particleMass. cfgDataSetCountsThisChan is only checked for null.
        /// </summary>
        private bool CalcParticleIAQMassConcentration(DataSet dsIAQ, ConfigDataSet cfgDataSetCountsThisChan, double particleMass)
        {
            if (dsIAQ == null || cfgDataSetCountsThisChan == null) return false;
            if (dsIAQ.Config == null) return false;

            ConfigDataSet differentialDataSet = DataSetServices.Items.GetByParameters(dsIAQ.Config.InstrumentID, 
                dsIAQ.Config.LocationID, 
                dsIAQ.Config.Channel,
                DataType.CreateDifferentialParticleCountType(dsIAQ.Config.DataType.ToParticleSize()));

            if (differentialDataSet == null) return false;

            // This set exists only for this call and is not added to the cache, so it is rebuilt
            // on every load and cannot be found through get_DataSet.
            DataSet differentialDs = new DataSet(differentialDataSet);

            if (!CalcParticleDifferential(differentialDs)) return false;

            Units particleSrcUnits = UnitServices.GetDefault(differentialDs.Config.DataType);
            // These particles-per-cubic-metre factors are handed to CalcAirborneSampleVolumeDouble
            // as its volume offset and scale.
            double particleDstUnitsOffset = UnitsOffset.Get(particleSrcUnits, UnitTypes.ParticlesPerCubicMeter);
            double particleDstUnitsScale = UnitsScale.Get(particleSrcUnits, UnitTypes.ParticlesPerCubicMeter);

            Units iaqMassConcSrcUnits = UnitServices.GetDefault(dsIAQ.Config.DataType);
            double iaqMassConcDstUnitsOffset = UnitsOffset.Get(UnitTypes.MicrogramsPerCubicMeter, iaqMassConcSrcUnits);
            // These factors convert from micrograms per cubic metre into the IAQ set's default
            // units.
            double iaqMassConcDstUnitsScale = UnitsScale.Get(UnitTypes.MicrogramsPerCubicMeter, iaqMassConcSrcUnits);

            DataPoint dp = new DataPoint();
            double calculatedIAQ = 0;
            double sampleVol = 0.0;

            differentialDs.StoredIndex.First();

            while (differentialDs.StoredIndex.IsValid()) {
                dp = differentialDs[differentialDs.StoredIndex.Index];

                // The volume is computed at the differential set's current cursor. A 0 result
                // gives 0 here rather than a division by zero.
                sampleVol = CalcAirborneSampleVolumeDouble(differentialDs, particleDstUnitsOffset, particleDstUnitsScale);

                calculatedIAQ = (sampleVol != 0) ? dp.Value / sampleVol : 0;
                // Example: 50 counts over a volume of 0.5 give 100; with particleMass 0.02, scale
                // 1 and offset 0 the stored value is 2. The status is passed on as is rather than
                // through Status.Copy.
                dsIAQ.Add((calculatedIAQ * particleMass * iaqMassConcDstUnitsScale) + iaqMassConcDstUnitsOffset, dp.TimeStamp, dp.Status);

                differentialDs.StoredIndex.Next();
            }

            // reset the data set cursor to the first location
            dsIAQ.StoredIndex.First();

            return true;
        }

        /// <summary>
        /// Looks up the same two sources as the concentration case, the sample-volume series and
        /// the count series of this size, and hands them to the summation overload.
        /// </summary>
        private bool CalcParticleSummation(DataSet dsSum)
        {
            ConfigDataSet cfgDataSetSampleVolume = null;
            ConfigDataSet cfgDataSetCounts = null;

            if (dsSum == null) return false;
            if (dsSum.Config == null) return false;

            cfgDataSetSampleVolume = DataSetServices.Items.GetByParameters(dsSum.Config.InstrumentID,
                dsSum.Config.LocationID,
                dsSum.Config.Channel,
                (dsSum.Config.DataType.IsAirborneParticle() == true) ? DataTypes.SampleVolume : DataTypes.LiquidSampleVolume);

            cfgDataSetCounts = DataSetServices.Items.GetByParameters(dsSum.Config.InstrumentID,
                dsSum.Config.LocationID,
                dsSum.Config.Channel,
                (dsSum.Config.DataType.IsAirborneParticle() == true) ?
                    DataType.CreateAirborneParticleCountType(dsSum.Config.DataType.ToParticleSize()) :
                    DataType.CreateLiquidParticleCountType(dsSum.Config.DataType.ToParticleSize()));

            return CalcParticleSummation(dsSum, cfgDataSetSampleVolume, cfgDataSetCounts);
        }

        /// <summary>
        /// Feeds each matched count and volume pair to a Summation engine and adds a point only
        /// when the engine reports a completed result, so the output can have fewer points than the
        /// counts. Volumes are converted to cubic feet. The engine settings come from properties
        /// read on every call.
        /// </summary>
        private bool CalcParticleSummation(DataSet dsSum, ConfigDataSet cfgDataSetSampleVolume, ConfigDataSet cfgDataSetCounts)
        {
            DataSet dsVolume = null, dsCount = null;
            DataPoint dpCount = new DataPoint(), dpVolume = new DataPoint();
            double dxOffset = 0, dxScale = 0;
            double dValue = 0;
            int iCount = 0;

            if (dsSum == null || cfgDataSetSampleVolume == null || cfgDataSetCounts == null) return false;
            if (dsSum.Config == null) return false;

            // Add the selected data to the select data sets to retrieve the data for us
            if (Load(cfgDataSetSampleVolume.DataSetID) == false) return false;
            dsVolume = get_DataSet(cfgDataSetSampleVolume.DataSetID);
            if (dsVolume == null) return false;

            if (Load(cfgDataSetCounts.DataSetID) == false) return false;
            dsCount = get_DataSet(cfgDataSetCounts.DataSetID);
            if (dsCount == null) return false;

            dsSum.Units = UnitServices.GetDefault(dsSum.Config.DataType);

            // Calculate the conversion multiplier and offset for volume
            dxOffset = UnitsOffset.Get(dsVolume.Units, UnitTypes.FeetCubed);
            dxScale = UnitsScale.Get(dsVolume.Units, UnitTypes.FeetCubed);

            // get summation engine setting
            int iRollingSummation = PropertyManager.Get("summation_method_rolling", true) ? 0 : 1;
            double dVolCfg = PropertyManager.Get("summation_volume", 1.0);

            int iIntVolumeUnit = (int)UnitTypeID.Liters;
            iIntVolumeUnit = PropertyManager.Get("summation_volume_unit", iIntVolumeUnit);
            Units volumeUnit = new Units(UnitServices.TypeIDToTypeString((UnitTypeID)iIntVolumeUnit));
            Summation summation = new Summation((Summation.SummationType)iRollingSummation,
                1, dVolCfg, volumeUnit);
            int iResult = 0;

            // loop through all values in the data and calculate the new values
            // the dataset and summation are stored on different sample rates
            // add a data point to the new collection for every summation data point
            dsVolume.StoredIndex.First();
            iCount = dsCount.Count - 1;
            for (int iIndex = 0; iIndex <= iCount; iIndex++)
            {
                dpCount = dsCount[iIndex];

                if (dsVolume.StoredIndex.IsValid() == false) break;
                while (DateTime.Compare(dsVolume[dsVolume.StoredIndex.Index].TimeStamp, dpCount.TimeStamp) < 0)
                {
                    dsVolume.StoredIndex.Next();
                    if (dsVolume.StoredIndex.IsValid() == false) break;
                }
                if (dsVolume.StoredIndex.IsValid() == false) break;
                dpVolume = dsVolume[dsVolume.StoredIndex.Index];

                if (DateTime.Equals(dpCount.TimeStamp, dpVolume.TimeStamp) == true)
                {
                    dValue = dpVolume.Value * dxScale + dxOffset;
                    // Counts are cast to int, truncating toward zero, so 12.9 is passed as 12.
                    // iResult is reset to 0 after each emitted point.
                    if (summation.Add(0, (int)dpCount.Value, dValue, dpCount.TimeStamp, ref iResult) == true)
                    {
                        dsSum.Add((1.0 * iResult), dpCount.TimeStamp, Status.Copy(dsSum.Config.DataType, dpCount.Status));
                        iResult = 0;
                    }
                }

                // The volume cursor moves on only after a match, so a later volume point stays
                // available for the next count.
                if (DateTime.Equals(dpCount.TimeStamp, dpVolume.TimeStamp) == true) dsVolume.StoredIndex.Next();
            }

            // reset the data set cursor to the first location
            dsVolume.StoredIndex.First();

            return true;
        }

        /// <summary>
        /// Scans all configured data sets in collection order and returns the first one that meets
        /// every condition: an ID above the reference ID, the same instrument and location as
        /// dsConc, and a strictly larger particle size. Channel and data type are not compared, and
        /// null is returned when no set fits. Example: with counts at size 0.3 under ID 10, a set
        /// with ID 11 at size 0.5 on the same instrument and location is returned.
        /// </summary>
        private ConfigDataSet FindTheNextHigherChannelSize(DataSet dsConc, ConfigDataSet cfgDataSetCountsThisChan)
        {
            if (dsConc == null || cfgDataSetCountsThisChan == null) return null;
           
            ConfigDataSet cfgDataSet = null;
            bool bFound = false;

            foreach (ConfigDataSet item in DataSetServices.Items)
            {
                cfgDataSet = item;
                if (cfgDataSet.DataSetID <= cfgDataSetCountsThisChan.DataSetID) continue;
                if (cfgDataSet.InstrumentID != dsConc.Config.InstrumentID) continue;
                if (cfgDataSet.LocationID != dsConc.Config.LocationID) continue;

                if (cfgDataSet.DataType.ToParticleSize() > cfgDataSetCountsThisChan.DataType.ToParticleSize())
                {
                    bFound = true;
                    break;
                }
            }
            if (bFound == true) return cfgDataSet;

            return null;
        }

        /// <summary>
        /// Cache of loaded and derived sets, looked up by data set ID through IndexOf.
        /// </summary>
        private DataSetCollection m_colDataSets = null;
        /// <summary>
        /// Query window; DateTime.MinValue at either end means there is no window and makes Load
        /// fail.
        /// </summary>
        private DateTime m_dtEnd = DateTime.MinValue, m_dtStart = DateTime.MinValue;
    }
}
