/*
 * Runs ElmeRo's installer code against the current user's registry and fresh temporary folders.
 * The helpers build a plug-in folder holding installation_app_data.json and a copy of this test
 * assembly as KtimaDGM.dll, create the CAD release keys, then run every installer that
 * Program.GetCadInstallers returns. Tests check the values written under each release's
 * Applications\KtimaDGM key, and that uninstall deletes those keys and the menu files named in the
 * per-user list. They also check that an entry whose CAD is absent is skipped without stopping
 * later entries, the ApplicationPlugins copy, and error 111 for missing or broken JSON. The tests
 * share the registry, so each creates or deletes the keys it relies on.
 */
using System;
using System.IO;
using System.Linq;
using ElmeRo;
using ElmeRo.Attributes;
using Microsoft.Win32;
using Xunit;

namespace KtimaDGM.Tests
{
    /// <summary>A plug-in's command class as ElmeRo reads it with dnlib.</summary>
    [CadCommandContainer]
    public class ElmeRoPluginCommands
    {
        /// <summary>
        /// KTMTESTCMD is the only command name the install test expects under each Commands key.
        /// </summary>
        [CommandMethod("KTMTESTCMD")]
        public void TestCommand() { }
    }

    /// <summary>
    /// Gives TestCommand a CommandMethod attribute that carries the command name as its constructor
    /// argument. The constructor itself stores nothing.
    /// </summary>
    public class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string name) { }
    }

    /// <summary>
    /// ElmeRo's install and uninstall as Main runs them (Main then shows a MessageBox). Mono keeps the
    /// registry under $HOME/.mono/registry; test.sh gives the test run a HOME of its own.
    /// </summary>
    public class ElmeRoTests
    {
        /// <summary>
        /// These are release keys under HKEY_CURRENT_USER. The assertions read the plug-in's
        /// registration under &lt;key&gt;\Applications\KtimaDGM.
        /// </summary>
        const string Gstarcad = @"Software\Gstarsoft\GstarCAD\R24.0\en-WW";
        const string Zwcad = @"Software\ZWSOFT\ZWCAD\2024\en-US";

        static string NewFolder()
        {
            // A GUID in the name gives each call a new, empty folder, so tests never share files.
            string dir = Path.Combine(Path.GetTempPath(), "elmero-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        // The shipped installation_app_data.json with a plug-in KtimaDGM.dll beside it.
        static string KtimaDgmFolder()
        {
            string dir = NewFolder();
            string bin = Path.GetDirectoryName(typeof(ElmeRoTests).Assembly.Location);
            // The JSON comes from the test output folder, and the running test assembly is copied
            // as KtimaDGM.dll. The DLL being registered therefore contains ElmeRoPluginCommands.
            File.Copy(Path.Combine(bin, "installation_app_data.json"), Path.Combine(dir, "installation_app_data.json"));
            File.Copy(typeof(ElmeRoTests).Assembly.Location, Path.Combine(dir, "KtimaDGM.dll"));
            // Both release keys are created before any install. Close releases the handle that
            // CreateSubKey returns.
            Registry.CurrentUser.CreateSubKey(Gstarcad).Close();
            Registry.CurrentUser.CreateSubKey(Zwcad).Close();
            return dir;
        }

        /// <summary>
        /// Runs the installers in the order GetCadInstallers yields them. The same folder is passed
        /// to the data provider and to each Install call.
        /// </summary>
        static void Install(string folder)
        {
            foreach (var installer in Program.GetCadInstallers(new InstallerDataProvider(folder)))
                installer.Install(folder);
        }

        [Fact]
        public void InstallRegistersThePluginWithGstarcadAndZwcad()
        {
            string folder = KtimaDgmFolder();
            Install(folder);
            foreach (string cad in new[] { Gstarcad, Zwcad })
            {
                RegistryKey app = Registry.CurrentUser.OpenSubKey(cad + @"\Applications\KtimaDGM");
                Assert.Equal(Path.Combine(folder, "KtimaDGM.dll"), app.GetValue("LOADER"));
                // LOADCTRLS and MANAGED are expected as the integers 2 and 1, not as strings.
                Assert.Equal(2, app.GetValue("LOADCTRLS"));
                Assert.Equal(1, app.GetValue("MANAGED"));
                Assert.Equal("KtimaDGM", app.GetValue("DESCRIPTION"));
                Assert.Equal(new[] { "KTMTESTCMD" }, app.OpenSubKey("Commands").GetValueNames());
                // The Groups key holds a BT_CMDS value whose data is its own name.
                Assert.Equal("BT_CMDS", app.OpenSubKey("Groups").GetValue("BT_CMDS"));
            }
        }

        [Fact]
        public void UninstallRemovesTheKeysAndTheListedMenuFiles()
        {
            string folder = KtimaDgmFolder();
            Install(folder);
            string cuix = Path.Combine(folder, "KtimaDGM.cuix");
            File.WriteAllText(cuix, "");
            // The per-user list in ApplicationData names the .cuix path on its own line. Uninstall
            // is expected to delete every file listed and then the list itself.
            string list = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "KtimaDGM.txt");
            Directory.CreateDirectory(Path.GetDirectoryName(list));
            File.WriteAllText(list, cuix + Environment.NewLine);

            // Only the first installer is uninstalled, yet both release keys must lose KtimaDGM,
            // because the product name is the same for every entry.
            var first = Program.GetCadInstallers(new InstallerDataProvider(folder)).First();
            first.Uninstall(first.ProductName);

            Assert.Null(Registry.CurrentUser.OpenSubKey(Gstarcad + @"\Applications\KtimaDGM"));
            Assert.Null(Registry.CurrentUser.OpenSubKey(Zwcad + @"\Applications\KtimaDGM"));
            Assert.False(File.Exists(cuix));
            Assert.False(File.Exists(list));
        }

        // Main's uninstall with the installation data beside ElmeRo.exe: none listed, then two products.
        [Fact]
        public void UninstallRemovesEveryListedProduct()
        {
            // Main reads the JSON beside ElmeRo's own assembly, so this test overwrites that file.
            // The finally block writes the shipped text back, so later tests see it unchanged.
            string json = Path.Combine(Path.GetDirectoryName(typeof(Program).Assembly.Location), "installation_app_data.json");
            string shipped = File.ReadAllText(json);
            // The keys are created directly, without installing, so only their removal is tested.
            Registry.CurrentUser.CreateSubKey(Gstarcad + @"\Applications\KtimaDGM").Close();
            Registry.CurrentUser.CreateSubKey(Zwcad + @"\Applications\KtimaTools").Close();
            try
            {
                // The first run, with an empty product list, must complete without error. The
                // second run lists KtimaDGM for Gstarcad and KtimaTools for Zwcad, and both keys
                // must be gone after it.
                File.WriteAllText(json, "{ ProductAssemblies: [] }");
                Program.Main(new[] { "U" });
                File.WriteAllText(json, "{ ProductAssemblies: [ { Name: 'KtimaDGM', Information: [ { CadApp: 'Gstarcad', Path: 'KtimaDGM.dll' } ] },"
                    + " { Name: 'KtimaTools', Information: [ { CadApp: 'Zwcad', Path: 'KtimaTools.dll' } ] } ] }");
                Program.Main(new[] { "U" });
            }
            finally
            {
                File.WriteAllText(json, shipped);
            }
            Assert.Null(Registry.CurrentUser.OpenSubKey(Gstarcad + @"\Applications\KtimaDGM"));
            Assert.Null(Registry.CurrentUser.OpenSubKey(Zwcad + @"\Applications\KtimaTools"));
        }

        // A ZWCAD release installed after the plug-in holds other applications but not ours; the ZWCAD M release
        // (read after every ZWCAD one) must still lose ours.
        [Fact]
        public void UninstallGoesOnPastAReleaseWithoutThePlugin()
        {
            string folder = KtimaDgmFolder();
            const string zwcadM = @"Software\ZWSOFT\ZWCADM\2024\en-US";
            Registry.CurrentUser.CreateSubKey(zwcadM).Close();
            Install(folder);
            // This key is created after Install, so that older release never received KtimaDGM.
            Registry.CurrentUser.CreateSubKey(@"Software\ZWSOFT\ZWCAD\2023\en-US\Applications\OtherApp").Close();

            var first = Program.GetCadInstallers(new InstallerDataProvider(folder)).First();
            first.Uninstall(first.ProductName);

            Assert.Null(Registry.CurrentUser.OpenSubKey(Zwcad + @"\Applications\KtimaDGM"));
            Assert.Null(Registry.CurrentUser.OpenSubKey(zwcadM + @"\Applications\KtimaDGM"));
        }

        // An entry for a CAD missing from the registry (no key at all, or only another release) installs nothing
        // and the GstarCAD entry after it is still registered.
        [Theory]
        [InlineData("ProgeCAD2024", "ProgeCAD2024", null)]
        [InlineData("ProgeCAD2024", "ProgeCAD2024", @"Software\PSOFT\progeCAD x64\R22")]
        [InlineData("ActCAD2022", "ActCAD2022", null)]
        [InlineData("ActCAD2023Standard", "ActCAD2023", null)]
        public void CadMissingFromTheRegistryLeavesTheNextEntriesInstalled(string cadApp, string cadFolder, string otherRelease)
        {
            string root = NewFolder();
            string folder = Path.Combine(root, "ElmeRo");
            // The CAD's folder is created beside the ElmeRo folder. In the ActCAD2023Standard row
            // it is named ActCAD2023, not after the CadApp value.
            Directory.CreateDirectory(Path.Combine(root, cadFolder));
            Directory.CreateDirectory(folder);
            File.Copy(typeof(ElmeRoTests).Assembly.Location, Path.Combine(folder, "KtimaDGM.dll"));
            File.WriteAllText(Path.Combine(folder, "installation_app_data.json"), "{ ProductAssemblies: [ { Name: 'KtimaDGM', Information: [ { CadApp: '"
                + cadApp + "', Path: 'KtimaDGM.dll' }, { CadApp: 'Gstarcad', Path: 'KtimaDGM.dll' } ] } ] }");
            // Deleting both vendor trees, with no error if they are missing, makes the CAD absent.
            // otherRelease then optionally adds back a key for a different release only.
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\PSOFT", false);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\ActCAD", false);
            if (otherRelease != null)
                Registry.CurrentUser.CreateSubKey(otherRelease).Close();
            Registry.CurrentUser.CreateSubKey(Gstarcad).Close();

            Install(folder);

            // Only the Gstarcad entry, listed second, has to end up registered. The failed first
            // entry must not stop the loop.
            Assert.Equal(Path.Combine(folder, "KtimaDGM.dll"), Registry.CurrentUser.OpenSubKey(Gstarcad + @"\Applications\KtimaDGM").GetValue("LOADER"));
        }

        // ProgeCAD and ActCAD take the folder named after the CAD beside ElmeRo's into ApplicationPlugins.
        [Theory]
        [InlineData("ProgeCAD2022", @"Software\PSOFT\progeCAD x64\R22\progeCAD-PRO:ENG\Profiles\Default\Config", "ApplicationPlugins/KtimaDGM")]
        [InlineData("ActCAD2022", @"Software\ActCAD\ActCAD 2022 Standard x64\R11\ActCAD-STD:ENG\Config", "")]
        public void ApplicationPluginsInstallCopiesThePluginFolder(string cadApp, string configKey, string packageContentsFolder)
        {
            string root = NewFolder();
            string folder = Path.Combine(root, "ElmeRo");
            // A Menu folder with a .cuix file is placed in the folder named after cadApp, beside
            // ElmeRo's folder. Install is expected to copy it.
            Directory.CreateDirectory(Path.Combine(root, cadApp, "Menu"));
            File.WriteAllText(Path.Combine(root, cadApp, "Menu", "KtimaDGM.cuix"), "menu");
            Directory.CreateDirectory(Path.Combine(root, "cad", "Help"));
            // HELPPREFIX points at root\cad\Help. The plug-in folder is expected in
            // ApplicationPlugins under that folder's parent, root\cad.
            Registry.CurrentUser.CreateSubKey(configKey).SetValue("HELPPREFIX", Path.Combine(root, "cad", "Help"));
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "installation_app_data.json"),
                "{ ProductAssemblies: [ { Name: 'KtimaDGM', Information: [ { CadApp: '" + cadApp + "', Path: 'KtimaDGM.dll' } ] } ] }");

            Install(folder);

            string plugin = Path.Combine(root, "cad", "ApplicationPlugins", "KtimaDGM");
            Assert.Equal("menu", File.ReadAllText(Path.Combine(plugin, "Menu", "KtimaDGM.cuix")));
            // PackageContents.xml goes into ApplicationPlugins/KtimaDGM in the first row, but
            // straight into root\cad in the second row, where packageContentsFolder is empty.
            Assert.Contains("ModuleName=\"KtimaDGM.dll\"", File.ReadAllText(Path.Combine(root, "cad", packageContentsFolder, "PackageContents.xml")));
        }

        [Theory]
        [InlineData(null)]
        [InlineData("{ ProductAssemblies: [")]
        public void MissingOrBrokenJsonGivesError111(string json)
        {
            string folder = NewFolder();
            // The null row leaves the folder with no JSON, and the other row writes truncated
            // JSON. Both must raise AcadLoaderException with ErrCode 111 from GetCadInstallers
            // itself, before any installer exists.
            if (json != null)
                File.WriteAllText(Path.Combine(folder, "installation_app_data.json"), json);
            var error = Assert.Throws<AcadLoaderException>(() => Program.GetCadInstallers(new InstallerDataProvider(folder)));
            Assert.Equal(111, error.ErrCode);
        }
    }
}
