/*
 * Builds one DllInformation per Information entry of a product assembly, then installs or
 * uninstalls them. On install, entries the registry editor supports get registry setup; the
 * others, when the installation folder exists, are routed by CAD name to a folder-copy helper
 * working in a sibling folder named after the CAD release. Uninstall removes registry entries,
 * then deletes the CUI files and folders listed in a per-product text file under the roaming
 * application-data folder. Install and Uninstall take their folder and product name as arguments.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using ElmeRo.RegistryEditors;

namespace ElmeRo.Installations
{
    public class Installer
    {
        public String ProductName { get; }
        /// <summary>
        /// One entry per Information element, in the order of pAssembly.Information.
        /// </summary>
        public List<DllInformation> Dlls { get; set; }
        public String installationFolder { get; }

        public Installer(String installationFolder, IProductAssembly pAssembly)
        {
            ProductName = pAssembly.Name;

            // Each entry keeps the constructor's folder for DllInstallationPath, while Install
            // builds sibling-folder paths from its own argument.
            Dlls = pAssembly.Information
                .Select(info => new DllInformation(installationFolder, info, ProductName))
                .ToList();
        }

        internal void Install(String installationFolder)
        {
            // Entries are handled in list order; an exception from one entry stops the remaining
            // ones.
            foreach (DllInformation dllInfo in Dlls)
            {
                //zwcad and autocad registry setup
                if (dllInfo.SupportsRegistryEditor())
                {
                    var registryEditor = new RegistryEditor(dllInfo);
                    registryEditor.SetupRegistry();
                }
                else if (Directory.Exists(installationFolder))
                {
					// Reached only when the registry route does not apply and installationFolder
					// exists; entries matching neither IsProgeCad nor IsActCAD are skipped.
					if (dllInfo.IsProgeCad())
					{
						String installationFolderFullPathProgecad = "";
						var progecadInstall = new ProgecadInstallationHelper();
						if (dllInfo.CadProgram.ToUpper() == "ProgeCAD2020".ToUpper())
						{
							// Sibling folder: installationFolder C:\Inst\Prod gives
							// C:\Inst\Prod\..\ plus the release name, which resolves to a folder
							// under C:\Inst; the copy runs only if it exists.
							installationFolderFullPathProgecad = Path.Combine(installationFolder, @"..\", "ProgeCAD2020");
							if (Directory.Exists(installationFolderFullPathProgecad))
								progecadInstall.installToProgeCAD(ProductName, installationFolderFullPathProgecad, dllInfo);
						}
						else if (dllInfo.CadProgram.ToUpper() == "ProgeCAD2022".ToUpper())
						{
							installationFolderFullPathProgecad = Path.Combine(installationFolder, @"..\", "ProgeCAD2022");
							if (Directory.Exists(installationFolderFullPathProgecad))
								progecadInstall.installToProgeCAD(ProductName, installationFolderFullPathProgecad, dllInfo);
						}
						else if (dllInfo.CadProgram.ToUpper() == "ProgeCAD2024".ToUpper())
						{
							installationFolderFullPathProgecad = Path.Combine(installationFolder, @"..\", "ProgeCAD2024");
							if (Directory.Exists(installationFolderFullPathProgecad))
								progecadInstall.installToProgeCAD(ProductName, installationFolderFullPathProgecad, dllInfo);
						}
						else
						{
							progecadInstall.installToProgeCAD(ProductName, installationFolder, dllInfo);
						}
					}
					else if (dllInfo.IsActCAD())
					{
						String installationFolderFullPathActcad = "";
						var actcadInstall = new ActcadInstallationHelper();
						// Uses the same case-sensitive prefixes as IsActCAD, so every entry
						// reaching here takes one of the three branches.
						if (dllInfo.CadProgram.StartsWith("ActCAD2022"))
						{
							// This branch passes the parent folder, not the release subfolder, to
							// a separate helper type; the other two pass the release folder.
							installationFolderFullPathActcad = Path.Combine(installationFolder, @"..\", "ActCAD2022");
							if (Directory.Exists(installationFolderFullPathActcad))
								new ActCAD2022InstallationHelper().installToActCAD(ProductName, Path.Combine(installationFolder, @"..\"), dllInfo);
						}
						else if (dllInfo.CadProgram.StartsWith("ActCAD2023"))
						{
							installationFolderFullPathActcad = Path.Combine(installationFolder, @"..\", "ActCAD2023");
							if (Directory.Exists(installationFolderFullPathActcad))
								actcadInstall.installToActCAD(ProductName, installationFolderFullPathActcad, dllInfo);
						}
						else if (dllInfo.CadProgram.StartsWith("ActCAD2024"))
						{
							installationFolderFullPathActcad = Path.Combine(installationFolder, @"..\", "ActCAD2024");
							if (Directory.Exists(installationFolderFullPathActcad))
								actcadInstall.installToActCAD(ProductName, installationFolderFullPathActcad, dllInfo);
						}
					}
				}
            }
        }

        internal void Uninstall(String productName)
        {
            foreach (var dllInfo in Dlls)
            {
                // Only registry-set entries are undone here; plugin folders written by the copy
                // helpers are left in place.
                if (dllInfo.SupportsRegistryEditor())
                {
                    var registryEditor = new RegistryEditor(dllInfo);
                    registryEditor.DeleteRegistry();
                }
            }

            // Runs after the registry loop even when no entry used the registry.
            cuiEraser(productName);
        }
        /// <summary>
        /// Each non-empty line of the list file names either a .cui or .cuix file to delete or a
        /// folder whose top-level files are deleted before the folder itself; paths that do not
        /// exist are skipped.
        /// </summary>
        private void cuiEraser(String productName)
        {
            if (File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), productName+".txt")))
            {
                var cuiListPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), productName + ".txt");
                var cuiListLines = File.ReadLines(cuiListPath);
                foreach (var line in cuiListLines)
                {
                    // EndsWith is case-sensitive here, so a line ending in .CUIX is handled as a
                    // folder.
                    if (!string.IsNullOrEmpty(line) && (line.EndsWith(".cuix") || line.EndsWith(".cui")))
                    {
                        if (File.Exists(line))
                        {
                            File.Delete(line);
                        }
                    }
                    else if (!string.IsNullOrEmpty(line) && !(line.EndsWith(".cuix") || line.EndsWith(".cui")))
                    {
                        if (Directory.Exists(line))
                        {
                            // Only top-level files are removed; Directory.Delete without recursion
                            // throws if the folder still holds subfolders.
                            var FilesInCuixFolder = Directory.GetFiles(line);
                            foreach (var file in FilesInCuixFolder)
                            {
                                File.Delete(file);
                            }
                            Directory.Delete(line);
                        }
                    }
                }
                // Deleted even when no line matched, so a second uninstall finds no list and does
                // nothing.
                File.Delete(cuiListPath);
            }
        }
    }
}
