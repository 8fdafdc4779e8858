/*
 * Checks the built KtimaDGM.dll itself. The installer must register its 27 commands under the
 * Gstarcad release key. A command that is refused its licence must leave the drawing's layer count
 * as it was. GetKthmClasses must produce one valid class for each data line of the KthmLayerProps
 * resource. The Applications\KtimaDGM key is deleted before and after the install test, so keys
 * left by other tests cannot change the command count.
 */
using System;
using System.IO;
using System.Linq;
using ElmeRo;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Microsoft.Win32;
using Xunit;

namespace KtimaDGM.Tests
{
    /// <summary>The built plug-in KtimaDGM.dll as the installer and the CAD (the host stand-in) take it.</summary>
    public class KtimaDgmPluginTests
    {
        [Fact]
        public void ElmeRoRegistersTheTwentySevenCommandsOfKtimaDgmForGstarcad()
        {
            const string gstarcad = @"Software\Gstarsoft\GstarCAD\R24.0\en-WW";
            string folder = Path.Combine(Path.GetTempPath(), "ktimadgm-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string bin = Path.GetDirectoryName(typeof(KtimaDgmPluginTests).Assembly.Location);
            File.Copy(Path.Combine(bin, "installation_app_data.json"), Path.Combine(folder, "installation_app_data.json"));
            // Unlike ElmeRoTests, the real plug-in assembly is copied, so the expected count of 27
            // comes from its own commands.
            File.Copy(typeof(KtimaDGM.Commands).Assembly.Location, Path.Combine(folder, "KtimaDGM.dll"));
            Registry.CurrentUser.CreateSubKey(gstarcad).Close();
            Registry.CurrentUser.DeleteSubKeyTree(gstarcad + @"\Applications\KtimaDGM", false);

            try
            {
                foreach (var installer in Program.GetCadInstallers(new InstallerDataProvider(folder)))
                    installer.Install(folder);

                string[] commands = Registry.CurrentUser.OpenSubKey(gstarcad + @"\Applications\KtimaDGM\Commands").GetValueNames();
                Assert.Equal(27, commands.Length);
                Assert.Contains("KTM_CheckKtimaDwg", commands);
                Assert.Contains("KTMLOADMENU", commands);
            }
            finally
            {
                Registry.CurrentUser.DeleteSubKeyTree(gstarcad + @"\Applications\KtimaDGM", false);
            }
        }

        /// <summary>
        /// Counts the records in the layer table inside a transaction that only reads. Commit ends
        /// the transaction before the count is returned.
        /// </summary>
        static int LayerCount(Database db)
        {
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                int count = ((LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForRead)).Cast<ObjectId>().Count();
                tr.Commit();
                return count;
            }
        }

        // The licence client's stand-in refuses, so KTM_CreateLayers must leave the drawing as it was.
        [Fact]
        public void ACommandStopsAtTheRefusedLicenceWithoutTouchingTheDrawing()
        {
            // A new empty document supplies the baseline layer count that the command must leave
            // unchanged.
            Document doc = Application.DocumentManager.Add("");
            int layers = LayerCount(doc.Database);

            new Commands().CreateLayers();

            Assert.Equal(layers, LayerCount(doc.Database));
        }

        [Fact]
        public void GetKthmClassesReadsEveryLineOfTheLayerClasses()
        {
            Application.DocumentManager.Add("");
            // Trims the \r of CRLF endings and skips lines that start with /. The first
            // ;-separated field of each remaining line must equal a class's layers joined by
            // commas, in the same order.
            var lines = KtimaDGM.Properties.Resources.KthmLayerProps.Split('\n').Select(x => x.TrimEnd('\r'))
                .Where(x => !x.StartsWith("/")).ToList();

            var classes = Commands.GetKthmClasses();

            Assert.Equal(lines.Select(x => x.Split(';')[0]), classes.Select(x => string.Join(",", x.Layers)));
            Assert.All(classes, x => Assert.True(x.IsOk));
        }
    }
}
