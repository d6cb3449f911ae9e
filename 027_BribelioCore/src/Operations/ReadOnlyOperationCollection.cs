namespace Bribelio.Core.Operations
{
    /// <summary>
    /// Represents a read-only collection of <see cref="IOperation"/> items.
    /// </summary>
    public class ReadOnlyOperationCollection : BaseOperationCollection
    {
        /// <summary>
        /// Initializes a new <see cref="ReadOnlyOperationCollection"/> instance.
        /// </summary>
        /// <param name="items">The initial items to include in collection.</param>
        public ReadOnlyOperationCollection(OperationCollection items)
            : base(items)
        {
        }
    }
}
