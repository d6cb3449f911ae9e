/*
 * Wraps a ConfigDataSetCollection by passing it to the BaseConfigDataSetCollection constructor; it
 * adds no members.
 */
using DortaTra.DataStructures.DataSets;

namespace DortaTra.Database.DataSets
{
    public class ReadOnlyConfigDataSetCollection : BaseConfigDataSetCollection
    {
        public ReadOnlyConfigDataSetCollection(ConfigDataSetCollection collection) : base(collection) { }
    }
}
