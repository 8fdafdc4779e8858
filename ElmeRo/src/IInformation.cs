/*
 * Settings for one CAD target of a product: program, version, relative DLL path, command and
 * LOADCTRLS.
 */
namespace ElmeRo
{
    public interface IInformation
    {
        string Version { get; set; }
        string CadApp { get; set; }
        string Path { get; set; }
        string CadCommand { get; set; }
        int LOADCTRLS { get; set; }
    }
}
