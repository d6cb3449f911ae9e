namespace LORLEDOR.Cache.Instrument.Setting
{
    using LORLEDOR.Core;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using LORLEDOR.Logging;
    using NHibernate.Linq;
    
    public partial class SettingCache
    {
        /// <summary>
        /// Selects all <see cref="Instrument"/> from the Data Source that corresponds with the given optional filter parameters
        /// </summary>
        /// <param name="instrumentId">The optional ID of the <see cref="Instrument"/></param>
        /// <param name="connectionId">The optional Connection ID of the <see cref="Instrument"/>'s <see cref="Connection"/></param>
        /// <param name="serialNumber">The optional Serial Number <see cref="Property.Value"/> of the <see cref="Instrument"/>'s <see cref="InstrumentSetting.Settings"/></param>
        /// <param name="location">The optional Location <see cref="Property.Value"/> of the <see cref="Instrument"/>'s <see cref="InstrumentSetting.Settings"/></param>
        /// <param name="productName">The optional Product Name <see cref="Property.Value"/> of the <see cref="Instrument"/>'s <see cref="InstrumentSetting.Settings"/></param>
        /// <param name="modelName">The optional Model Name <see cref="Property.Value"/> of the <see cref="Instrument"/>'s <see cref="InstrumentSetting.Settings"/></param>
        /// <returns>The <see cref="IEnumerable{Instrument}"/> of <see cref="Instrument"/> that corresponds tho the given optional filter parameters</returns>
        public IEnumerable<Instrument> SelectInstruments(Guid? instrumentId = null, Guid? connectionId = null, string serialNumber = null, string location = null, string productName = null, string modelName = null)
        {
            try
            {
                // Inner join with the settings, so an instrument that has no setting rows never
                // appears in the result.
                var query =
                    from i in this.CurrentSession.Query<Instrument>().Fetch(inst => inst.Connection)
                    from ikv in i.InstrumentSetting.Settings
                    select new { i, ikv, pn = ikv.Name, pv = ikv.Value };


                // Id, connection, product and model filters run in the database. Product and model
                // match single setting rows, so when both are given a row must satisfy both and
                // nothing is returned.
                var results = (instrumentId != null) ? query.Where(ias => ias.i.Id == instrumentId) : query;

                results = (connectionId != null) ? results.Where(ias => ias.i.Connection.Id == connectionId) : results;

                results =
                    (!string.IsNullOrEmpty(productName)) ? results.Where(ias => ias.pn.Value == "Product Name" && ias.pv.Value == productName) : results;

                results = (!string.IsNullOrEmpty(modelName)) ? results.Where(ias => ias.pn.Value == "Model Name" && ias.pv.Value == modelName) : results;

                // Rows are grouped in memory by instrument. Each instrument's settings are the
                // rows left after the database filters, so with a product filter only that one
                // pair is left.
                var collated = results.ToArray().GroupBy(ig => ig.i.Id).Select(ig => new 
                {
                    Instrument = ig.First(i => i.i.Id == ig.Key).i,
                    Settings = ig.Select(s => new KeyValuePair<string, string>(s.pn.Value, s.pv.Value)).ToArray()
                });

                // Location and serial number are checked in memory against those remaining pairs,
                // so combining them with product or model filters removes every instrument.
                collated = (!string.IsNullOrEmpty(location)) ? collated.Where(ias => ias.Settings.Any(s => s.Key == "Location Number" && s.Value == location)) : collated;

                collated = (!string.IsNullOrEmpty(serialNumber)) ? collated.Where(ias => ias.Settings.Any(s => s.Key == "Serial Number" && s.Value == serialNumber)) : collated;

                var instruments = collated.Select(ias => ias.Instrument).ToArray();

                // Eager fetching
                foreach (var c in instruments)
                {
                    // Loads the related objects while the session is open so callers can read them
                    // later.
                    NHibernate.NHibernateUtil.Initialize(c.Connection);
                    NHibernate.NHibernateUtil.Initialize(c.InstrumentSetting);
                    NHibernate.NHibernateUtil.Initialize(c.InstrumentSetting.Settings);
                }

                return instruments;
            }
            catch (NHibernate.QueryException qe)
            {
                // Logs the failing query text and rethrows with the original stack trace.
                Log.AddMessage("QUERYSTRING : " + qe.QueryString, LogMessageSeverity.Error);
                throw;
            }
            catch (Exception ex)
            {
                Log.AddMessage("MESSAGE: " + ex.Message, LogMessageSeverity.Error);
                throw;
            }
        }
    }
}
