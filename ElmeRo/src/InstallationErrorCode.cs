/*
 * Fixed numeric codes for installation failures, including a catch-all unspecified error.
 */
namespace ElmeRo
{
    public enum InstallationErrorCode
    {
        JsonFileError = 111,
        RootInstallationFolderNotFound = 333,
        CadDllNotFound = 444,
        NoCommandContainerAttribute = 555,
        UnspecifiedError = 999
    }
}
