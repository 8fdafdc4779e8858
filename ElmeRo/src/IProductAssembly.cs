/*
 * A product name with one Information entry per CAD target; Installer builds a DllInformation from
 * each entry.
 */
namespace ElmeRo
{
    public interface IProductAssembly
    {
        string Name { get; set; }
        Information[] Information { get; set; }
    }
}
