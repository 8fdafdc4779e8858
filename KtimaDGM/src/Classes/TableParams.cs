/*
 * Holds a height and width pair, with a parameterless constructor.
 */
namespace KtimaDGM.Classes
{
    internal class TableParams
    {
        public double tbHeight { get; set; }
        public double tbWidth { get; set; }

        public TableParams() { }


    }
}
