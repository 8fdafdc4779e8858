/*
 * Supplies an installation folder path and a DataTransferObject.
 */
namespace ElmeRo
{
    public interface IInstallerDataProvider
    {
        string GetInstallationFolder();
        DataTransferObject GetTransferObject();
    }
}
