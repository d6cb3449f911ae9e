/*
 * A class-based key/value pair whose Key and Value can be reassigned after construction; the
 * parameterless constructor leaves both at their defaults.
 */
namespace QuaveTix.Helpers
{
    public class KeyValuePairMutable<TKey, TValue>
    {

        public KeyValuePairMutable()  
        {
            Key = default;
            Value = default;
        }

        public KeyValuePairMutable(TKey key, TValue value)
        {
            Key = key;
            Value = value;
        }

        public TKey Key { get; set; }

        public TValue Value { get; set; }
    }
}
