/*
 * Installs a product as a plugin for the CAD family that IsProgeCad accepts. It finds the
 * program's main folder from per-user registry keys for the matching release, creates
 * ApplicationPlugins and a ProductName subfolder under it, copies the whole installation folder
 * tree there, then writes an empty PackageContents.xml in the main folder and one listing the
 * product DLL in the plugin subfolder. The registry search runs from release keys made of R and
 * two digits down to profile Config keys, whose HELPPREFIX value locates the main folder. Nothing
 * is installed when no main folder is found.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using System.Xml.XPath;
using Microsoft.Win32;
using System.Text.RegularExpressions;
using System.Collections.Generic;


namespace ElmeRo.Installations
{
    internal class ProgecadInstallationHelper
    {
        /// <summary>
        /// All lookups are under HKEY_CURRENT_USER, so only settings of the current user are
        /// searched.
        /// </summary>
        private static readonly RegistryKey _regCurrentUser = Registry.CurrentUser;
		private static readonly String _progecadRegistryRoot = @"Software\PSOFT\progeCAD x64";
		/// <summary>
		/// Compared with Version values parsed from release key names: R24 becomes 24.0.
		/// </summary>
		private static readonly Version _progeCADVersion2024 = new Version("24.0");
		private static readonly Version _progeCADVersion2022 = new Version("22.0");
		private static readonly Version _progeCADVersion2020 = new Version("20.0");
        /// <summary>
        /// installationFolder is the source tree that is copied; ProductName names both the plugin
        /// subfolder and the DLL listed in the XML.
        /// </summary>
        public void installToProgeCAD(String ProductName, String installationFolder, DllInformation dllInfo)
        {
			// Null when no HELPPREFIX value is found; Directory.Exists(null) returns false, so the
			// install is then skipped.
			String _mainFolder = GetMainFolderPath(dllInfo);

			if (Directory.Exists(_mainFolder))
			{
				//ApplicationPlugins folder in main application folder => string
				String _applicationPluginFolder = CreatePluginMainFolder(_mainFolder);

				//Subfolder in ApplicationPlugins folder with product.name => string
				String _applicationPluginSubfolder = CreatePluginSubfolder(_applicationPluginFolder, ProductName);

				//Copies files from the installation folder to plugin subfolder
				copyDllsToPluginSubfolder(_applicationPluginSubfolder, installationFolder);

				//PackageContents.xml in main application folder
				CreateAndSaveEmptyXmlFile(_mainFolder);

				//PackageContens.xml in a folder where dlls are copied
				CreateAndSaveFullXmlFile(_applicationPluginSubfolder, ProductName);
			}

        }
        public void CreateAndSaveEmptyXmlFile(String applicationMainFolder)
        {
            // Saved over any existing file, so the main folder always ends with an empty
            // Components list after an install.
            XDocument xml = new XDocument(new XElement("ApplicationPackage", new XElement("Components")));
            saveXmlToFolder(xml, applicationMainFolder);
        }

        public void CreateAndSaveFullXmlFile(String applicationPluginSubfolder, String ProductName)
        {
            // Declares one component with AppName ProductName and ModuleName ProductName plus
            // .dll, e.g. Prod gives Prod.dll.
            XDocument xml = new XDocument(new XElement("ApplicationPackage", new XElement("Components", new XElement("ComponentEntry", new XAttribute("AppName", ProductName), new XAttribute("ModuleName", (ProductName + ".dll"))))));
            saveXmlToFolder(xml, applicationPluginSubfolder);
        }

        public String CreatePluginMainFolder(String applicationMainFolder)
        {
            String pluginFolder = Path.Combine(applicationMainFolder, "ApplicationPlugins");
            if (!Directory.Exists(pluginFolder))
            {
                Directory.CreateDirectory(pluginFolder);
            }
            return pluginFolder;
        }

        public String CreatePluginSubfolder(String applicationPluginFolder, String ProductName)
        {
            String pluginSubfolder = Path.Combine(applicationPluginFolder, ProductName);
            // An existing subfolder is reused; files already in it stay unless the copy overwrites
            // them.
            Directory.CreateDirectory(pluginSubfolder);
            return pluginSubfolder;
        }

        public void copyDllsToPluginSubfolder(String applicationPluginSubfolder, String installationFolder)
        {

            //Plugin content directory
            String currentPath = installationFolder;

            //Looking for subdirectories in plugin content directory
            var subdirectoriesToMake = Directory.GetDirectories(currentPath, "*", SearchOption.AllDirectories);
            //Creating subdirectories (if there are any) in package folder
            foreach (string dirPath in subdirectoriesToMake)
            {
                // Maps paths by string Replace: C:\Inst\Prod\x with source C:\Inst\Prod and target
                // P gives P\x; Replace changes every occurrence, not only the leading one.
                Directory.CreateDirectory(dirPath.Replace(currentPath, applicationPluginSubfolder));
            }
            //Looking for ALL files in plugin context directory
            var filesToCopy = Directory.GetFiles(currentPath, "*.*", SearchOption.AllDirectories);
            //Copying all files (dlls, xmls, cuixs) to package folder
            foreach (string filePath in filesToCopy)
            {
                // true overwrites files left by an earlier install.
                File.Copy(filePath, filePath.Replace(currentPath, applicationPluginSubfolder), true);
            }
        }

        public void saveXmlToFolder(XDocument xml, String destinationFolder)
        {
            // Both XML files share the name PackageContents.xml; only the folder differs.
            xml.Save(Path.Combine(destinationFolder, "PackageContents.xml"));
        }

		public String GetMainFolderPath(DllInformation dllInfo)
		{
			
			// Stays empty for entries not matching IsProgeCad; FirstOrDefault sets it to null when
			// no release or profile key matches.
			String _mainFolder = "";
			//ProgeCAD 2020+ registry
			if (dllInfo.IsProgeCad())
			{
				if (dllInfo.CadProgram.ToUpper() == "Progecad2024".ToUpper())
				{
					// Takes the first profile Config path across the matching releases, in
					// registry enumeration order.
					_mainFolder = GetProgeCADReleaseKeys(_progeCADVersion2024)
						.SelectMany(r => GetProgeCADSubfolderKeys(r))
						.FirstOrDefault();
				}
				else if (dllInfo.CadProgram.ToUpper() == "Progecad2022".ToUpper())
				{
					_mainFolder = GetProgeCADReleaseKeys(_progeCADVersion2022)
						.SelectMany(r => GetProgeCADSubfolderKeys(r))
						.FirstOrDefault();
				}
				else if (dllInfo.CadProgram.ToUpper() == "Progecad2020".ToUpper())
				{
					_mainFolder = GetProgeCADReleaseKeys(_progeCADVersion2020)
						.SelectMany(r => GetProgeCADSubfolderKeys(r))
						.FirstOrDefault();
				}
			}

			// Opens the key under the current user, creating it if absent; a null path is replaced
			// with an empty string first.
			RegistryKey progeCADRegistryKey = Registry.CurrentUser.CreateSubKey(_mainFolder ?? "");
			if (progeCADRegistryKey.GetValue("HELPPREFIX") != null)
			{
				// Appending ..\ points at the parent of the HELPPREFIX folder: C:\P\Help gives
				// C:\P\Help\..\, which resolves to C:\P.
				return Path.Combine(progeCADRegistryKey.GetValue("HELPPREFIX").ToString(), @"..\");
			}
			return null;
		}

		/// <summary>
		/// Subkey names under the root made of R and exactly two digits, case-insensitive, e.g.
		/// R24; an empty sequence when the root key is missing.
		/// </summary>
		private static IEnumerable<String> GetProgeCADReleaseKeys()
		{
			return _regCurrentUser.OpenSubKey(_progecadRegistryRoot)
				?.GetSubKeyNames().Where(key => Regex.Match(key, @"^^R\d\d{1}$", RegexOptions.IgnoreCase).Success) ?? Enumerable.Empty<String>();
		}

		private static IEnumerable<String> GetProgeCADReleaseKeys(Version progeCADVersion)
		{
			var subKeys = GetProgeCADReleaseKeys();
			// Takes the characters after R, as many as the first listed key's length minus one:
			// R24 gives 24, then 24.0. With no keys the lambda never runs, so First is not
			// reached.
			return subKeys.Where(key =>
			new Version(key.Substring(1, subKeys.First().Length - 1) + ".0") == progeCADVersion);
		}

		/// <summary>
		/// Maps a release key to the registry path of the Default profile Config key under each
		/// subkey whose name matches the fixed pattern exactly; the paths are relative to
		/// HKEY_CURRENT_USER.
		/// </summary>
		private static IEnumerable<String> GetProgeCADSubfolderKeys(String releaseKey)
		{
			// Path.Combine joins with backslashes, which is also the registry path separator.
			String exedirRootKeyForVersion = Path.Combine(_progecadRegistryRoot, releaseKey);
			return _regCurrentUser.OpenSubKey(exedirRootKeyForVersion)
				.GetSubKeyNames().Where(key => Regex.Match(key, @"^progeCAD-PRO:ENG{1}$", RegexOptions.IgnoreCase).Success)
				.Select(key => Path.Combine(_progecadRegistryRoot, releaseKey, key, "Profiles", "Default", "Config"));
		}
	}
}
