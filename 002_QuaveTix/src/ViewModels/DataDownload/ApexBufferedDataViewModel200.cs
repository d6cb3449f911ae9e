/*
 * Binds the base class's four data calls straight to 2.x driver methods, which already return the
 * types the base expects, so no record conversion happens here. The 2.0 instrument's calls are
 * bound in its own constructor. Each 2.1 to 2.4 constructor first passes its instrument through
 * the generic Generation2, which packs the instrument and its four calls into a Calls object. The
 * private constructor then unpacks that into the base constructor, letting one generic method
 * serve four instrument types that share no single type.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument;
using ApexZDriver.v200.Concretes;

namespace QuaveTix.ViewModels.DataDownload
{
    /// <summary>
    /// Downloads the buffered samples of a second-generation (2.0 to 2.4) instrument.
    /// </summary>
    public class ApexBufferedDataViewModel200 : ApexBufferedDataViewModel
    {
        /// <summary>
        /// Unlike the base's 1.x constructor, results pass through untouched.
        /// </summary>
        public ApexBufferedDataViewModel200(ApexZDriver.v200.ApexZInstrument instrument, AutoDiscoverResponse apex)
            : base(instrument, apex,
                () => instrument.GetCalibration(),
                () => instrument.GetStatus(),
                (page, start, end, locations) => instrument.GetHistoricSamples(page, PageSize, start, end, locations),
                (start, end, locations) => instrument.GetHistoricSamplesCount(start, end, locations))
        {
        }

        /// <summary>
        /// Which of these constructors runs is picked by the static type of the instrument passed
        /// in.
        /// </summary>
        public ApexBufferedDataViewModel200(ApexZDriver.v210.ApexZInstrument instrument, AutoDiscoverResponse apex)
            : this(Generation2(instrument), apex)
        {
        }

        public ApexBufferedDataViewModel200(ApexZDriver.v220.ApexZInstrument instrument, AutoDiscoverResponse apex)
            : this(Generation2(instrument), apex)
        {
        }

        public ApexBufferedDataViewModel200(ApexZDriver.v230.ApexZInstrument instrument, AutoDiscoverResponse apex)
            : this(Generation2(instrument), apex)
        {
        }

        public ApexBufferedDataViewModel200(ApexZDriver.v240.ApexZInstrument instrument, AutoDiscoverResponse apex)
            : this(Generation2(instrument), apex)
        {
        }

        private ApexBufferedDataViewModel200(Calls calls, AutoDiscoverResponse apex)
            : base(calls.Instrument, apex, calls.GetCalibration, calls.GetStatus, calls.GetSamples, calls.GetSampleCount)
        {
        }

        /// <summary>
        /// The 2.1 to 2.4 instrument classes share their calls but not a single type.
        /// </summary>
        private static Calls Generation2<TCurrentSettings, TRecipe, TConfig>(Generation2Instrument<TCurrentSettings, TRecipe, TConfig> instrument)
            where TCurrentSettings : ApexZDriver.v200.Concretes.CurrentSettings
            where TRecipe : ApexZDriver.v200.Concretes.Recipe
            where TConfig : ApexZDriver.v210.Concretes.InstrumentConfig
        {
            // Each lambda captures the instrument and calls it only when the base class invokes
            // it, passing the base's PageSize for every page.
            return new Calls
            {
                Instrument = instrument,
                GetCalibration = () => instrument.GetCalibration(),
                GetStatus = () => instrument.GetStatus(),
                GetSamples = (page, start, end, locations) => instrument.GetHistoricSamples(page, PageSize, start, end, locations),
                GetSampleCount = (start, end, locations) => instrument.GetHistoricSamplesCount(start, end, locations),
            };
        }

        /// <summary>
        /// A plain holder, filled by Generation2 and read once by the private constructor.
        /// </summary>
        private class Calls
        {
            public ApexZInstrumentBase Instrument;
            public Func<Task<Calibration>> GetCalibration;
            public Func<Task<Status>> GetStatus;
            public Func<int, DateTime?, DateTime?, List<int>, Task<IList<SimplifiedSample>>> GetSamples;
            public Func<DateTime?, DateTime?, List<int>, Task<int?>> GetSampleCount;
        }
    }
}
