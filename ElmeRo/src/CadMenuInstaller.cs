/*
 * Installs a product's menu file into a CAD host that is reached only by reflection on the
 * supplied client type, chosen by which vendor text that type's full name contains. InstallMenus
 * runs the fixed sequence: read a folder prefix, the host version and a support-path variable
 * name; create the per-user menu folder under AppData; clear old menu files there and copy the CUI
 * file in; then unload the old menu, copy the .cuix into the host's first support folder and load
 * it. Paths used along the way are recorded, one per line, in AppData\<product>.txt. The outcome
 * is shown in a message box.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using System.Reflection;

namespace ElmeRo
{
    public class CadMenuInstaller
    {
        private readonly Type _clientType;
        private readonly string _productName;
        private readonly FileInfo _cuiFile;
        private readonly string _cadType;
        private string _cuiFileName => _cuiFile.Name;
        private string CuiPath => Path.GetDirectoryName(_cuiFile.FullName);


        /// <summary>
        /// cadType is passed to GetClientType, where "ActCAD" selects a different version
        /// threshold; the three-argument constructor leaves it null.
        /// </summary>
        public CadMenuInstaller(Type clientType, string productName, FileInfo cuiFile, string cadType)
        {
            _clientType = clientType;
            _productName = productName;
            _cuiFile = cuiFile;
            _cadType = cadType;
        }

        public CadMenuInstaller(Type clientType, string productName, FileInfo cuiFile)
        {
            _clientType = clientType;
            _productName = productName;
            _cuiFile = cuiFile;
        }

        /// <summary>
        /// The steps depend on each other in this order: the copy only succeeds once the old file
        /// is deleted, and the install routines load the file from the folder that GetUserCuiPath
        /// returned.
        /// </summary>
        public void InstallMenus()
        {
            //Get CUI data
            var (prefix, version, supportPathVariable) = GetCuiInstallationData(); 

            //Get user CUI folder
            var menuFilePath = GetUserCuiPath(prefix, version);

            //Delete the Old Cui Files
            DeletePrexistingFiles(menuFilePath);

            //Copy CUI folder files to the user's CUI folder 
            CopyCuiFilesToMenuFilePath(menuFilePath);
            
            //Install menus
            try
            {
                if (ClientIsAcad())
                {
                    // AutoCAD, IntelliCAD and Gstarcad clients share this routine; only ZWCAD
                    // takes the COM menu-group path below.
                    InstallMenusProgeAcad(menuFilePath, supportPathVariable, version, _cadType);
                }
                else if (ClientIsZwcad())
                {
                    InstallMenusZwcad(menuFilePath, supportPathVariable);
                }
                else if (ClientIsIntelicad())
                {
                    InstallMenusProgeAcad(menuFilePath, supportPathVariable, version, _cadType);
                }
                else if (ClientIsGstarcad())
                {
                    InstallMenusProgeAcad(menuFilePath, supportPathVariable, version, _cadType);
                }

                // Reached even when no client check matched, in which case nothing was loaded.
                MessageBox.Show($"Η εγκατάσταση του {_productName} ολοκληρώθηκε επιτυχώς");
            }
            catch (AcadLoaderException er)
            {
                MessageBox.Show("Παρουσιάστηκε πρόβλημα εγκατάστασης. Κωδικός σφάλματος: " + er.ErrCode);
            }

        }

        /// <summary>
        /// Returns (folder prefix, four-character host version, name of the system variable that
        /// holds the support path). An unrecognised client gets three empty strings, so the user
        /// path collapses to AppData\&lt;product&gt;.
        /// </summary>
        private (string, string, string) GetCuiInstallationData()
        {
            if (ClientIsIntelicad())
            {
                string executingDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                DirectoryInfo di = new DirectoryInfo(Path.Combine(executingDirectory));
                // ProgeCAD and ActCAD are told apart only by whether the installer's own folder
                // name starts with "ProgeCAD".
                bool isProgeCAD = di.Name.StartsWith("ProgeCAD");
                string clientName = isProgeCAD ? "ProgeCAD" : "ActCAD";
                return (clientName, InvokeGetSystemVariableMethod("ICADVER"),"ROAMABLEROOTPREFIX");
            }
            else if (ClientIsZwcad())
            {
                return ("Zwcad", InvokeGetSystemVariableMethod("ACADVER"), "ACADPREFIX");
            }
            else if (ClientIsAcad())
            {
                return ("Acad", InvokeGetSystemVariableMethod("ACADVER"), "ACADPREFIX");
            }
            else if (ClientIsGstarcad())
            {
                return ("Acad", InvokeGetSystemVariableMethod("ACADVER"), "ACADPREFIX");
            }
            else
            {
                return ("", "", "");
            }
        }

        /// <summary>
        /// Builds AppData\&lt;product&gt;\&lt;prefix&gt;\&lt;version&gt;, for example
        /// AppData\&lt;product&gt;\Acad\23.1, creating it when needed.
        /// </summary>
        private string GetUserCuiPath(string prefix, string version)
        {
            var fileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _productName, prefix, version);

            if (!Directory.Exists(fileName))
            {
                Directory.CreateDirectory(fileName);
            }

            // Only non-ProgeCAD folders are recorded in the product's .txt list.
            if (prefix != "ProgeCAD")
            {
                WriteSupportCuiPath(fileName);
            }
            
            return fileName;
        }

        /// <summary>
        /// Only the top folder is cleared. This is required because the FileInfo.CopyTo call in
        /// CopyCuiFilesToMenuFilePath does not overwrite and throws if the file already exists.
        /// </summary>
        private void DeletePrexistingFiles(string menuFilePath)
        {
            var dirInfo = new DirectoryInfo(menuFilePath);
            new[] { "*.mnr", "*.cui", "*.cuix", "*.mnu", "*.png" }.SelectMany(i => dirInfo.GetFiles(i, SearchOption.TopDirectoryOnly)).ToList().ForEach(f => f.Delete());
        }
        private void DeleteIconFiles(string menuFilePath)
        {
            var dirInfo = new DirectoryInfo(menuFilePath);
            new[] { "*.png" }.SelectMany(i => dirInfo.GetFiles(i, SearchOption.TopDirectoryOnly)).ToList().ForEach(f => f.Delete());
        }


        private void CopyCuiFilesToMenuFilePath(string menuFilePath)
        {
            var destFile = Path.Combine(menuFilePath, _cuiFile.Name);
            _cuiFile.CopyTo(destFile);
        }
        /// <summary>
        /// Replaces every top-level .png in iconFinalPath with the ones from iconOriginPath; CopyTo
        /// does not overwrite, so the delete must come first.
        /// </summary>
        private void CopyCuiImagesToMenuFilePath(string iconOriginPath, string iconFinalPath)
        {
            //Delete all the png files from the final path
            DeleteIconFiles(iconFinalPath);
            //Copy all the png files from the origin folder to the final path
            var dirInfo = new DirectoryInfo(iconOriginPath);
            new[] { "*.png" }.SelectMany(i => dirInfo.GetFiles(i, SearchOption.TopDirectoryOnly)).ToList().ForEach(f => f.CopyTo(Path.Combine(iconFinalPath, f.Name)));
        }
        

        /// <summary>
        /// Looks for a public static GetSystemVariable on the client type, then on its base type,
        /// and keeps the first four characters of the result, so "23.1s" becomes "23.1". It returns
        /// empty when neither type has the method or the result is null, and throws if the value is
        /// shorter than four characters.
        /// </summary>
        private string InvokeGetSystemVariableMethod(string param)
        {
            string methodeName = "GetSystemVariable";
            var methodInfo = _clientType.GetMethod(methodeName) ?? _clientType.BaseType.GetMethod(methodeName);
            return methodInfo?.Invoke(null, new object[] { param })?.ToString().Substring(0, 4) ?? string.Empty;
        }

        private bool ClientIsAcad() => _clientType.FullName.Contains("Autodesk");

        private bool ClientIsZwcad() => _clientType.FullName.Contains("ZwCAD");

        private bool ClientIsIntelicad() => _clientType.FullName.Contains("IntelliCAD");

        private bool ClientIsGstarcad() => _clientType.FullName.Contains("Gssoft");

        /// <summary>
        /// The partial menu is unloaded before the new file is copied into the support path and
        /// loaded again. A failed copy only shows the paths involved, and loading still goes ahead
        /// with the file in the user menu folder.
        /// </summary>
        private void InstallMenusProgeAcad(string menuFilePath, string supportPathVariable, string version, string cadType)
        {
            var menuFile = UninstallMenusProgeAutoCAD(menuFilePath);
            try
            {
                CopyCuixToSupportPath(menuFilePath, supportPathVariable, version, cadType);

            }
            catch (Exception e)
            {
                MessageBox.Show("CopyCuixToSupportPath" + "\n"
                + menuFilePath + "\n" +
                supportPathVariable + "\n" +
                version);

            }
            _clientType.GetMethod("LoadPartialMenu").Invoke(null, new object[] { menuFile });
        }
        private void InstallMenusZwcad(string menuFilePath, string supportPathVariable)
        {

            // ZcadApplication is used late-bound through dynamic, so MenuGroups, Unload and Load
            // are resolved at run time.
            dynamic app = _clientType.GetProperty("ZcadApplication").GetValue(null, null);
            try
            {
                for (int i = 0; i < app.MenuGroups.Count; i++)
                {
                    var undefinedMenuGroup = app.MenuGroups[i];
                    // Menu groups are matched by the upper-cased product name, so "Elme" matches a
                    // group named "ELME".
                    if (undefinedMenuGroup.Name == _productName.ToUpper())
                    {
                        undefinedMenuGroup.Unload();
                    }
                }
                CopyCuixToSupportPath(menuFilePath, supportPathVariable);
                app.MenuGroups.Load(Path.Combine(menuFilePath, _cuiFileName));


            }
            catch (Exception Ex)
            {
                var errorMessage = Ex.Message;
            }
        }

        /// <summary>
        /// Unloads by the full path of the CUI file in the user menu folder and returns that path,
        /// which is later used for LoadPartialMenu.
        /// </summary>
        private string UninstallMenusProgeAutoCAD(string menuFilePath)
        {
            var menuFile = Path.Combine(menuFilePath, _cuiFileName);
            _clientType.GetMethod("UnloadPartialMenu").Invoke(null, new object[] { menuFile });
            return menuFile;
        }

        /// <summary>
        /// Uses only the first entry of the semicolon-separated support path. Its folder three
        /// levels up names the brand: for a support path C:\A\B\C\D, the brand is "A". ZWCAD gets
        /// &lt;product&gt;ZW.cuix. PSOFT at version 20.0 gets &lt;product&gt;.cui, and PSOFT also
        /// receives the icons in both folders.
        /// </summary>
        private void CopyCuixToSupportPath(string menuFilePath, string supportPathVariable, string version = "", string cadType = "")
        {
            //Folder name
            var folderName = _productName;

            // The version decides whether GetSystemVariable is called on the client type or its
            // base type.
            var clientType = GetClientType(version, cadType);
            var supportPath = clientType.GetMethod("GetSystemVariable").Invoke(null, new object[] { supportPathVariable })
                .ToString().Trim().Split(';')[0];
            var supPathDir = Path.GetDirectoryName(Path.Combine(supportPath,@"..\..\..\"));
            var brandName = new DirectoryInfo(supPathDir).Name;

            var fullFileName = _productName + ".cuix";
            if (brandName.Equals("ZWCAD"))
            {
                fullFileName = _productName + "ZW.cuix";
            }

            if (brandName.Equals("PSOFT"))
            {
                if (version.Equals("20.0"))
                {
                    fullFileName = folderName + ".cui";
                }
                CopyCuiImagesToMenuFilePath(CuiPath, menuFilePath);
                CopyCuiImagesToMenuFilePath(CuiPath, supportPath);
            }

            // This reduces to fullFileName itself; the menu folder part is dropped by GetFileName.
            var fileToCopy = Path.GetFileName(Path.Combine(menuFilePath, fullFileName));
            TryCopy(supportPath, Path.Combine(CuiPath, fullFileName), Path.Combine(supportPath, fileToCopy));

            // PSOFT support copies are not recorded in the .txt list.
            if (!brandName.Equals("PSOFT"))
            {
                WriteSupportCuiPath(Path.Combine(supportPath, fullFileName));
            }
        }
        
        /// <summary>
        /// An empty version keeps the client type, and a version that System.Version cannot parse
        /// throws. IntelliCAD switches to the base type from 22.0, or from 11.1 when cadType is
        /// "ActCAD". Every client then also switches when the version is above 18.2, so "23.1"
        /// always selects the base type, while ActCAD "10.0" keeps the client type.
        /// </summary>
        private Type GetClientType(string version, string cadType = "")
        {
            var clientType = _clientType;

            if (version != "")
            {
                Version docVersion = new Version(version);
                if (ClientIsIntelicad())
                {
                    if (cadType != "ActCAD")
                    {
                        Version intelliCadClientVersion = new Version("22.0");
                        if (docVersion >= intelliCadClientVersion)
                        {
                            clientType = _clientType.BaseType;
                        }
                    }
                    else
                    {
                        Version actcadClientVersion = new Version("11.1");
                        if (docVersion >= actcadClientVersion)
                        {
                            clientType = _clientType.BaseType;
                        }
                    }
                }

                if (version != "")
                {
                    Version gsstarClientVersion = new Version("18.2");
                    if (docVersion > gsstarClientVersion)
                    {
                        clientType = _clientType.BaseType;
                    }
                }
            }

            return clientType;
        }
        
        /// <summary>
        /// Copies only when the support folder and the source exist, deleting any older destination
        /// first. It returns true on success. A missing path or any exception is reported in a
        /// message box and returns false.
        /// </summary>
        private bool TryCopy(string supportPath, string source, string destination)
        {
            try
            {

                if (Directory.Exists(supportPath) && File.Exists(source))
                {
                    if (File.Exists(destination))
                    {
                        File.Delete(destination);
                    }
                    File.Copy(source, destination);
                    return true;
                }
                else
                {
                    MessageBox.Show(supportPath +" or "+ source+ " not exist");
                    
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Try to copy from " + source + " to " + destination + " \n\n " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Keeps AppData\&lt;product&gt;.txt as a list of distinct paths. It creates the file with
        /// the first path, and later appends a path only if no existing line matches it exactly
        /// (case-sensitive).
        /// </summary>
        private void WriteSupportCuiPath(string supportCuiPath)
        {
            var txtFilePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _productName + ".txt");
            if (!File.Exists(txtFilePath))
            {
                // Create a file to write to.
                using StreamWriter sw = File.CreateText(txtFilePath);
                sw.WriteLine(supportCuiPath);
            }
            else
            {
                List<string> list = File.ReadAllLines(txtFilePath).ToList();
                var result = list.Any(x => x.Equals(supportCuiPath));
                if (!result)
                {
                    using StreamWriter sw = File.AppendText(txtFilePath);
                    sw.WriteLine(supportCuiPath);
                }
            }
        }
    }
}
