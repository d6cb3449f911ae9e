using System.Windows;


namespace Bribelio.License
{
    /// <summary>
    /// Represents the method that is called when a <see cref="Bribelio.License.Product"/> is added.
    /// </summary>
    public delegate void ProductAdded(Product item, bool newProduct);
}
