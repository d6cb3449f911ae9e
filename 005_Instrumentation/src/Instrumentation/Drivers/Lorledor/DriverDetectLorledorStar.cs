/*
 * Probes Modbus unit addresses 1 to 63 one at a time for instruments. GetNextCommand hands the
 * base driver a register read. OnResponse parses the answer and either queues a follow-up read or
 * raises the detection event and advances the address. OnTimeout drops the pending read so the
 * next call builds a fresh one. For each address, a 50-register read from 40001 supplies identity,
 * battery voltage, record count and format flags; firmware 138 and later also gets a one-register
 * read at 40199 for the location name count.
 */
using System;

using DortaTra.Core;
using Logging;



using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.Devices;
using Instrumentation.Protocols.Modbus;


using DortaTra.Database.Instrumentation.Devices;

namespace Instrumentation.Drivers.Lorledor
{
    public class DriverDetectLorledorStar : DriverDetect
    {
        /// <summary>
        /// Taken from the instrument list when the ID read is known, otherwise built from the
        /// registers; null until a first read has been parsed.
        /// </summary>
        private ConfigInstrument m_cfgDetectedInstrument;
        private int m_iDetectedRecordCount;
        private int m_iDetectedLocationNameCount;
        /// <summary>
        /// Set from bit value 8 of register 40050 on firmware 148 and later; when set, the maximum
        /// location name length is halved.
        /// </summary>
        private bool m_bAreLocationNamesHalved;

        /// <summary>
        /// The read still awaiting an answer; null means the next GetNextCommand call starts a new
        /// probe at the current address.
        /// </summary>
        private DriverMsgCommandModbus m_msgNextCommand;

        public DriverDetectLorledorStar()
            : this(null)
        {
        }

        public DriverDetectLorledorStar(ConfigDriver cfgDriver)
            : base(cfgDriver)
        {
            m_cfgDetectedInstrument = null;
            m_iDetectedRecordCount = 0;
            m_iDetectedLocationNameCount = 0;
            m_bAreLocationNamesHalved = false;

            m_msgNextCommand = null;
        }

        public override bool Start()
        {
            if (m_indexAddress == null)
            {
                return false;
            }

            // Limits the probe to unit addresses 1 to 63, setting the limits before base.Start
            // runs.
            m_indexAddress.MinIndex = 1;
            m_indexAddress.MaxIndex = 63;

            return base.Start();
        }

        protected override DriverMsgCommand GetNextCommand()
        {
            if (m_indexAddress == null)
            {
                return null;
            }

            // The same command object is returned on every call until OnResponse or OnTimeout
            // clears it. Building a new one also wipes the previous results, so nothing carries
            // over from one address to the next.
            if (m_msgNextCommand == null)
            {
                //
                //Read the instrument's register block, starting with the firmware version.
                //
                m_cfgDetectedInstrument = null;
                m_iDetectedRecordCount = 0;
                m_iDetectedLocationNameCount = 0;
                m_bAreLocationNamesHalved = false;
                // Reads 50 registers, 40001 through 40050, which covers every register the
                // first-response parser uses, up to the flag register 40050.
                m_msgNextCommand = new DriverMsgCommandModbusReadRegs(DriverID, null,
                    (short)m_indexAddress.Index, 40001, 50);
            }

            return m_msgNextCommand;
        }

        protected override void OnResponse(DriverMsgResponse msgResponse)
        {
            int iMaxLocationNameLength = 0;

            if (m_indexAddress == null)
            {
                return;
            }

            if (msgResponse == null)
            {
                return;
            }

            if (msgResponse.CommandSent == null)
            {
                return;
            }

            // Cleared before parsing, so a failed parse finishes this address instead of repeating
            // the same read.
            m_msgNextCommand = null;

            try
            {
                //
                //Get the registers read from the response.
                //
                DriverMsgCommandModbusReadRegs msgCommandRead = (DriverMsgCommandModbusReadRegs)(msgResponse.CommandSent);
                // These casts assume the sent command and the response are register reads; any
                // other type throws and is logged below.
                short[] arrRegData = ((DriverMsgResponseModbusReadRegs)(msgResponse)).ReadRegisters;

                if (msgCommandRead.DataAddress == 40001)
                {
                    int iPlcAddress, iZeroBasedAddress;

                    //
                    //Get the firmware version major number.
                    //
                    iPlcAddress = 40001;
                    // Because the block starts at 40001, each register's zero-based address is
                    // also its index in arrRegData: 40001 is index 0 and 40050 is index 49.
                    iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                    short siFirmwareMajor = arrRegData[iZeroBasedAddress];

                    //
                    //Get the instrument's ID.
                    //
                    iPlcAddress = 40005;
                    iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                    // The ID spans two registers, 40005 and 40006, which ShortsToInt combines.
                    int iInstrumentId = ExpressConvert.ShortsToInt(
                        arrRegData[iZeroBasedAddress],
                        arrRegData[iZeroBasedAddress + 1]);

                    // An instrument already known by this ID is reused as is, and its model,
                    // battery, serial number, view volume and flow units are not read from the
                    // registers.
                    m_cfgDetectedInstrument = InstrumentServices.Items.GetItemById(iInstrumentId);
                    if (m_cfgDetectedInstrument == null)
                    {
                        //
                        //Get the instrument's model name.
                        //
                        iPlcAddress = 40007;
                        iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                        string sInstrumentModel = ExpressConvert.ShortsToStr(
                            arrRegData, iZeroBasedAddress, iZeroBasedAddress + 7);
                        // Trimmed and upper-cased so the LPC check below matches regardless of
                        // padding or case.
                        string sInstrumentModelTrim = sInstrumentModel.Trim().ToUpper();

                        //
                        //Get the instrument's battery voltage.
                        //
                        iPlcAddress = 40023;
                        iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                        float fInstrumentBatteryVoltage = arrRegData[iZeroBasedAddress];
                        // For LPC models the raw register value is used directly as the voltage;
                        // for any other model a raw 365 becomes 3.65.
                        if (!sInstrumentModelTrim.Equals("LPC"))
                        {
                            //
                            //The register holds hundredths of a volt.
                            //
                            fInstrumentBatteryVoltage = fInstrumentBatteryVoltage / 100.0f;
                        }

                        //
                        //Get the instrument's serial number.
                        //
                        iPlcAddress = 40015;
                        iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                        string sInstrumentSerialNumber = ExpressConvert.ShortsToStr(arrRegData,
                            iZeroBasedAddress, iZeroBasedAddress + 7);

                        //
                        //Get the instrument's viewed volume element.
                        //
                        float fViewVolume = 100.0f;
                        // Firmware below 142 keeps the default view volume of 100; from 142 on,
                        // the value comes from 40040 scaled by 100, so a raw 2500 gives 25.
                        if (siFirmwareMajor >= 142)
                        {
                            iPlcAddress = 40040;
                            iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                            fViewVolume = arrRegData[iZeroBasedAddress] / 100.0f;
                        }

                        //
                        //Get the flow rate units.
                        //
                        Units unitsFlowRate = UnitTypes.CubicFeetPerMinute;
                        // Firmware below 141, or a blank units string, keeps cubic feet per
                        // minute; otherwise the units are built from the two-register string at
                        // 40041.
                        if (siFirmwareMajor >= 141)
                        {
                            iPlcAddress = 40041;
                            iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                            string sUnitsFlowRate = ExpressConvert.ShortsToStr(arrRegData,
                                iZeroBasedAddress, iZeroBasedAddress + 1);
                            sUnitsFlowRate = sUnitsFlowRate.Trim();
                            if (sUnitsFlowRate.Length > 0)
                            {
                                unitsFlowRate = new Units(sUnitsFlowRate);
                            }
                        }

                        m_cfgDetectedInstrument = new ConfigInstrument(iInstrumentId, sInstrumentSerialNumber,
                            InstrumentServices.MakeName(sInstrumentSerialNumber),
                            ConfigInstrument.NeverDownloadedDate, fInstrumentBatteryVoltage,
                            unitsFlowRate);
                        if (m_cfgDetectedInstrument != null)
                        {
                            m_cfgDetectedInstrument.ViewVolume = fViewVolume;
                        }
                    }
                    //
                    //Determine the number of records in memory.
                    //
                    iPlcAddress = 40024;
                    iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);
                    // The record count is read for known and new instruments alike.
                    m_iDetectedRecordCount = arrRegData[iZeroBasedAddress];

                    //
                    //Determine whether location names are stored in halves.
                    //
                    m_bAreLocationNamesHalved = false;
                    if (siFirmwareMajor >= 148)
                    {
                        iPlcAddress = 40050;
                        iZeroBasedAddress = ModbusConvert.PlcAddressToZeroBasedAddress(iPlcAddress);

                        if ((arrRegData[iZeroBasedAddress] & 8) != 0)
                        {
                            m_bAreLocationNamesHalved = true;
                        }
                    }

                    // Only firmware 138 and later gets the second read. Older firmware leaves
                    // m_msgNextCommand null, so detection finishes on this response with no
                    // location names.
                    if (siFirmwareMajor >= 138)
                    {
                        m_msgNextCommand = new DriverMsgCommandModbusReadRegs(DriverID, null,
                            (short)m_indexAddress.Index, 40199, 1);
                    }
                }
                else if (msgCommandRead.DataAddress == 40199)
                {
                    //
                    //Determine the number of location names in memory.
                    //
                    m_iDetectedLocationNameCount = arrRegData[0];

                    if (m_iDetectedLocationNameCount > 0)
                    {
                        // The name count sits at index 0 of the one-register reply. The maximum
                        // length is 8, or 4 when names are halved, and stays 0 when there are no
                        // names; because it is a local, it can be nonzero only when the event is
                        // raised from this second response.
                        iMaxLocationNameLength = 8;
                        if (m_bAreLocationNamesHalved)
                        {
                            iMaxLocationNameLength /= 2;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as a wrong response type or a short register array, is
                // logged, and the address then finishes with whatever was gathered, possibly with
                // a null configuration.
                Logging.DiagnosticServices.Log(ex);
            }

            base.OnResponse(msgResponse);

            // A null next command means this address is done, so the event reports the results and
            // the index moves on. Next's result is not checked here; past 63 the index becomes
            // invalid.
            if (m_msgNextCommand == null)
            {
                RaiseDetectedInstrumentEvent(new EventArgsDetectInstrument(m_cfgDetectedInstrument,
                    m_indexAddress.Index, m_iDetectedRecordCount,
                    m_iDetectedLocationNameCount, iMaxLocationNameLength));
                m_indexAddress.Next();
            }
        }

        protected override void OnTimeout(DriverMsgTimeout msgTimeout)
        {
            // Clearing the pending read makes the next GetNextCommand start over with a 40001
            // read. If the 40199 read is the one that timed out, the results of the first read are
            // discarded too. The index is not advanced here.
            m_msgNextCommand = null;
            base.OnTimeout(msgTimeout);
        }
    }
}
