
namespace DortaTra.Database.DataSets
{
    /// <summary>
    /// A strongly typed list of the current data values for an instrument.
    /// </summary>
    public class ReadOnlyCurrentDataCollection : BaseCurrentDataCollection
    {
        /// <summary>
        /// Wraps the given collection through the base class constructor and adds no members of its
        /// own.
        /// </summary>
        public ReadOnlyCurrentDataCollection(CurrentDataCollection collection) :
            base(collection)
        {
        }
    }
}
