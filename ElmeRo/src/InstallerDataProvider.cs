namespace ElmeRo
{
  using Newtonsoft.Json;
  using System.IO;

  /// <summary>
  /// implementation of <seealso cref="IInstallerDataProvider"/>
  /// </summary>
  internal class InstallerDataProvider : IInstallerDataProvider
  {
    private readonly string _installationFolder;

    /// <summary>
    /// Ctor
    /// </summary>
    /// <param name="installationFolder">installation folder</param>
    public InstallerDataProvider(string installationFolder)
      => _installationFolder = installationFolder;

    /// <summary>
    /// <inheritdoc/>
    /// <para>if not found throws <seealso cref="AcadLoaderException"/></para>
    /// </summary>
    /// <returns><inheritdoc/></returns>
    /// <exception cref="AcadLoaderException"></exception>
    public string GetInstallationFolder()
    {
      if (Directory.Exists(_installationFolder))
        return _installationFolder;
      else
        throw new AcadLoaderException(InstallationErrorCode.RootInstallationFolderNotFound);
    }

    /// <summary>
    /// <inheritdoc/>
    /// <para>if json file no found or it has incorrect structure
    /// throws <seealso cref="AcadLoaderException"/></para>
    /// </summary>
    /// <returns><inheritdoc/></returns>
    /// <exception cref="AcadLoaderException"></exception>
    public DataTransferObject GetTransferObject()
    {
      try
      {
        return JsonConvert
          .DeserializeObject<DataTransferObject>(File
          .ReadAllText(Path.Combine(_installationFolder, "installation_app_data.json")));
      }
      catch
      {
        throw new AcadLoaderException(InstallationErrorCode.JsonFileError);
      }
    }
  }
}
