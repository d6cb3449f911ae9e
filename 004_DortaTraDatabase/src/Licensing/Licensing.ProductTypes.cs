namespace DortaTra.Database.Licensing
{


    /// <summary>
    /// Shared product values, one per key pair. Copies of these fields share their option lists, so
    /// changing options through a copy changes them for every user.
    /// </summary>
    public class ProductTypes
    {
        private ProductTypes()
        {
            // do not instantiate
        }

        // Note that these variable are declared static so that the are
        // created and initialized when the program is opened, which is
        // before any of these constants will be referenced.
        public static readonly ProductType DortaTra_v2 = new ProductType(ProductKeyPairs.DortaTra_v2);
        public static readonly ProductType DortaTra_v3 = new ProductType(ProductKeyPairs.DortaTra_v3);
        public static readonly ProductType DortaTra_v5 = new ProductType(ProductKeyPairs.DortaTra_v5);
        public static readonly ProductType DortaTra_v7 = new ProductType(ProductKeyPairs.DortaTra_v7);

        public static readonly ProductType ThisApplication = new ProductType(ProductKeyPairs.ThisApplication);
    }
}
