/*
 * Installs a product's ActCAD 2022 plugin files for the current user. installToActCAD finds
 * ActCAD's main folder from the HELPPREFIX value under the first Config key in the current user's
 * registry. Only if that folder, the installation folder and its ActCAD2022 subfolder all exist
 * does it continue. It then uses ProgecadInstallationHelper to create the plugin folders, mirrors
 * the ActCAD2022 subfolder into them, and writes the XML file. Any failed check ends the install
 * with no error.
 */
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ElmeRo.Installations
{
    internal class ActCAD2022InstallationHelper
    {
        private static readonly RegistryKey _regCurrentUser = Registry.CurrentUser;
        private static readonly Version _actCADVersion2022 = new Version("22.0");
        private static readonly string _actCADRegistryRoot = @"Software\ActCAD\ActCAD 2022 Standard x64";

        public void installToActCAD(string ProductName, string installationFolder, DllInformation dllInfo)
        {
            var helper = new ProgecadInstallationHelper();
            string mainActCADFolderPath = GetMainActCADFolderPath(dllInfo);
            if (Directory.Exists(mainActCADFolderPath))
            {
                if (Directory.Exists(installationFolder))
                {
                    if (Directory.Exists(Path.Combine(installationFolder, @"ActCAD2022")))
                    {
                        string mainFolder = helper.CreatePluginMainFolder(mainActCADFolderPath);
                        string applicationPluginSubfolder = helper.CreatePluginSubfolder(mainFolder, ProductName);
                        copyDllsToPluginSubfolder(applicationPluginSubfolder, installationFolder);
                        helper.CreateAndSaveFullXmlFile(mainActCADFolderPath, ProductName);
                    }
                }
            }
        }

        private string GetMainActCADFolderPath(DllInformation dllInfo)
        {
            string configKey = "";
            if (dllInfo.IsActCAD2022())
            {
                // Takes the first child of the first release subkey and builds its Config path,
                // e.g. release R1 with child A gives Software\ActCAD\ActCAD 2022 Standard
                // x64\R1\A\Config.
                configKey = GetActCADReleaseKeys().SelectMany(r => GetActCADSubfolderKeys(r)).FirstOrDefault();
            }

            RegistryKey registryKey = _regCurrentUser.CreateSubKey(configKey ?? "");
            // A null result makes Directory.Exists in installToActCAD false, so nothing is
            // installed.
            if (registryKey.GetValue("HELPPREFIX") == null)
                return null;
            // Appends ..\ to the HELPPREFIX path without resolving it, pointing one level above.
            return Path.Combine(registryKey.GetValue("HELPPREFIX").ToString(), @"..\");
        }

        private IEnumerable<string> GetActCADSubfolderKeys(string releaseKey)
        {
            string path = Path.Combine(_actCADRegistryRoot, releaseKey);
            return _regCurrentUser.OpenSubKey(path).GetSubKeyNames().Select((string key) => Path.Combine(_actCADRegistryRoot, releaseKey, key, "Config"));
        }

        private static IEnumerable<string> GetActCADReleaseKeys()
        {
            // Yields no names when the ActCAD 2022 root key is missing.
            return _regCurrentUser.OpenSubKey(_actCADRegistryRoot)?.GetSubKeyNames() ?? Enumerable.Empty<string>();
        }

        public void copyDllsToPluginSubfolder(string applicationPluginSubfolder, string installationFolder)
        {
            var dllPluginFolder = Path.Combine(installationFolder, @"ActCAD2022");
            if (Directory.Exists(dllPluginFolder))
            {
                // Directories are created before files are copied so every target folder already
                // exists.
                foreach (string dirPath in Directory.GetDirectories(dllPluginFolder, "*", SearchOption.AllDirectories))
                {
                    Directory.CreateDirectory(dirPath.Replace(dllPluginFolder, applicationPluginSubfolder));
                }
                foreach (string dllFile in Directory.GetFiles(dllPluginFolder, "*.*", SearchOption.AllDirectories))
                {
                    // Replace maps each source path into the plugin subfolder, e.g.
                    // inst\ActCAD2022\x.dll becomes plugin\x.dll; existing files are overwritten.
                    File.Copy(dllFile, dllFile.Replace(dllPluginFolder, applicationPluginSubfolder), overwrite: true);
                }

            }
        }
    }
}
