using System.Collections.Generic;

namespace Models
{
    /// <summary>
    /// The products (symbol and long name) the user can trade, as the program last listed them.
    /// </summary>
    public static class Products
    {
        public static IList<PTListItem<string>> ProductsList { get; private set; } = new List<PTListItem<string>>();

        public static void UpdateProductsList(IEnumerable<PTListItem<string>> products)
        {
            ProductsList = new List<PTListItem<string>>(products);
        }
    }
}
