/*
 * Installs a plug-in into the current user's ActCAD folder. installToActCAD calls
 * GetMainFolderPath, which looks up a profile key under HKCU for the CAD program chosen in
 * DllInformation and turns its HELPPREFIX value into a folder path. If that folder exists, it
 * creates ApplicationPlugins\<ProductName>, copies the whole installation tree into it, and writes
 * two PackageContents.xml files. The main folder gets one with no components, and the plug-in
 * folder gets one listing <ProductName>.dll.
 */
using Microsoft.Win32;
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace ElmeRo.Installations
{
    internal class ActcadInstallationHelper
    {
        private static readonly RegistryKey _regCurrentUser = Registry.CurrentUser;
        private static readonly string _actRegistryRoot = @"SOFTWARE\ActCAD";
        /// <summary>
        /// These strings are compared, ignoring case, with the subkey names directly under
        /// SOFTWARE\ActCAD.
        /// </summary>
        private static readonly string _actCADVersion2023Pro = @"ActCAD 2023 Professional x64";
        private static readonly string _actCADVersion2023Standard = @"ActCAD 2023 Standard x64";
        private static readonly string _actCADVersion2024Pro = @"ActCAD 2024 Professional x64";
        private static readonly string _actCADVersion2024Standard = @"ActCAD 2024 Standard x64";


        /// <summary>
        /// A null path from GetMainFolderPath makes Directory.Exists return false, so nothing is
        /// installed. The manifests are written after the copy, so a PackageContents.xml at the
        /// root of the installation folder is replaced by the generated one.
        /// </summary>
        public void installToActCAD(string ProductName, string installationFolder, DllInformation dllInfo)
        {
            var applicationsMainFolder = GetMainFolderPath(dllInfo);
            if (Directory.Exists(applicationsMainFolder))
            {
                var applicationsPackageSubfolder = CreatePluginMainFolder(applicationsMainFolder);
                var applicationsPluginSubfolder = CreatePluginSubfolder(applicationsPackageSubfolder, ProductName);
                copyDllsToPluginSubfolder(applicationsPluginSubfolder, installationFolder);
                CreateAndSaveEmptyXmlFile(applicationsMainFolder);
                CreateAndSaveFullXmlFile(applicationsPluginSubfolder, ProductName);
            }
        }

        /// <summary>
        /// Save overwrites any existing manifest in the main folder with an empty Components list.
        /// </summary>
        public void CreateAndSaveEmptyXmlFile(string applicationMainFolder)
        {
            XDocument packageContentsContentsFile = new XDocument(new XElement(
                                         "ApplicationPackage",
                                         new XElement("Components")));
            saveXmlToFolder(packageContentsContentsFile, applicationMainFolder);
        }

        /// <summary>
        /// For example, ProductName "Foo" produces a ComponentEntry with AppName="Foo" and
        /// ModuleName="Foo.dll", so the DLL must carry the product name.
        /// </summary>
        public void CreateAndSaveFullXmlFile(string applicationPluginSubfolder, string ProductName)
        {
            XDocument packageContentsContentsFile = new XDocument(new XElement(
                                         "ApplicationPackage",
                                         new XElement("Components",
                                                new XElement("ComponentEntry",
                                                    new XAttribute("AppName", ProductName),
                                                    new XAttribute("ModuleName", ProductName + @".dll")))));
            saveXmlToFolder(packageContentsContentsFile, applicationPluginSubfolder);
        }

        public string CreatePluginMainFolder(string applicationMainFolder)
        {
            var applicationsPackageSubfolder = Path.Combine(applicationMainFolder, "ApplicationPlugins");
            if (!Directory.Exists(applicationsPackageSubfolder))
            {
                Directory.CreateDirectory(applicationsPackageSubfolder);
            }
            return applicationsPackageSubfolder;
        }
        public string CreatePluginSubfolder(string applicationPluginFolder, string ProductName)
        {
            var applicationsPluginSubfolder = Path.Combine(applicationPluginFolder, ProductName);
            // CreateDirectory does nothing when the folder already exists, so a reinstall reuses
            // the same plug-in folder.
            Directory.CreateDirectory(applicationsPluginSubfolder);
            return applicationsPluginSubfolder;

        }

        public void copyDllsToPluginSubfolder(string applicationPluginSubfolder, string installationFolder)
        {
            //Copy sub-folders 
            var sourceDirectory = installationFolder;
            var destinationDirectoryApplication = applicationPluginSubfolder;
            // Directories are created first so that every File.Copy target folder exists.
            // Destination paths come from swapping the source prefix, e.g. C:\Inst\lib\a.dll
            // becomes <plug-in folder>\lib\a.dll.
            var directories = Directory.GetDirectories(sourceDirectory, "*", SearchOption.AllDirectories);
            foreach (var directory in directories)
            {
                Directory.CreateDirectory(directory.Replace(sourceDirectory, destinationDirectoryApplication));
            }

            //Copy files form sub-folders
            var files = Directory.GetFiles(sourceDirectory, "*.*", SearchOption.AllDirectories);
            foreach (var file in files)
            {
                // Overwrite is true, so files from an earlier install are replaced instead of
                // raising an IOException.
                File.Copy(file, file.Replace(sourceDirectory, destinationDirectoryApplication), true);
            }

        }
        public void saveXmlToFolder(XDocument xml, string destinationFolder)
        {
            xml.Save(Path.Combine(destinationFolder, "PackageContents.xml"));
        }
        /// <summary>
        /// CadProgram is matched, ignoring case, against four fixed names. A match is used only
        /// when the matching release key exists in the registry. The result is the
        /// Profiles\Default\Config path under that release key.
        /// </summary>
        public string GetMainFolderPath(DllInformation dllInfo)
        {
            var currentUserRegistry = @"";
            if (dllInfo.IsActCAD())
            {
                if (dllInfo.CadProgram.ToUpper() == "ActCAD2023Pro".ToUpper() && GetActCADReleaseKeys(_actCADVersion2023Pro).Count() >0)
                    currentUserRegistry = GetActCADReleaseKeys(_actCADVersion2023Pro)
                        .SelectMany(r => GetActCADSubfolderKeys(r)).First();
                else if (dllInfo.CadProgram.ToUpper() == "ActCAD2023Standard".ToUpper() && GetActCADReleaseKeys(_actCADVersion2023Standard).Count() > 0)
                    currentUserRegistry = GetActCADReleaseKeys(_actCADVersion2023Standard)
                       .SelectMany(r => GetActCADSubfolderKeys(r)).First();
                else if (dllInfo.CadProgram.ToUpper() == "ActCAD2024Pro".ToUpper() && GetActCADReleaseKeys(_actCADVersion2024Pro).Count() > 0)
                    currentUserRegistry = GetActCADReleaseKeys(_actCADVersion2024Pro)
                       .SelectMany(r => GetActCADSubfolderKeys(r)).First();
                else if (dllInfo.CadProgram.ToUpper() == "ActCAD2024Standard".ToUpper() && GetActCADReleaseKeys(_actCADVersion2024Standard).Count() > 0)
                    currentUserRegistry = GetActCADReleaseKeys(_actCADVersion2024Standard)
                       .SelectMany(r => GetActCADSubfolderKeys(r)).First();

            }
            // CreateSubKey opens the key, or creates it if it is missing, so the read below runs
            // against a key that exists.
            RegistryKey processKey = _regCurrentUser.CreateSubKey(currentUserRegistry);
            if (processKey.GetValue("HELPPREFIX") != null)
            {
                // The result is the parent of the help folder, left unnormalised. For example,
                // HELPPREFIX "C:\Act\Help" gives "C:\Act\Help\..\", which the file system resolves
                // to C:\Act.
                return Path.Combine(processKey.GetValue("HELPPREFIX").ToString(), @"..\");
            }
            return null;

        }


        /// <summary>
        /// Keeps subkey names made of R followed by exactly two digits, such as R23, ignoring case.
        /// </summary>
        private static IEnumerable<string> GetActCADReleaseKeys()
        {
            return _regCurrentUser
                .OpenSubKey(_actRegistryRoot)
                .GetSubKeyNames()
                .Where(key => Regex.Match(key, @"^^R\d\d{1}$", RegexOptions.IgnoreCase).Success);
        }

        /// <summary>
        /// The null-conditional and the ?? return an empty sequence when SOFTWARE\ActCAD is absent.
        /// Registry names are unique ignoring case, so at most one name matches.
        /// </summary>
        private static IEnumerable<string> GetActCADReleaseKeys(string actCADVersion)
        {
            return _regCurrentUser
                .OpenSubKey(_actRegistryRoot)
                ?.GetSubKeyNames()
                .Where(x => x.Equals(actCADVersion, StringComparison.OrdinalIgnoreCase)) ?? Enumerable.Empty<string>();
        }
        /// <summary>
        /// Every subkey name maps to the same Config path, so the sequence repeats that path once
        /// per subkey. It is empty when the release key has no subkeys.
        /// </summary>
        private static IEnumerable<string> GetActCADSubfolderKeys(string releaseKey)
        {
            var actCADSubKey = Path.Combine(_actRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(actCADSubKey)
                .GetSubKeyNames()
                .Select(key => Path.Combine(_actRegistryRoot, releaseKey,"Profiles", "Default", "Config"));
        }
    }
}
