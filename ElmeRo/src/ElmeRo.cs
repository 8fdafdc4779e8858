/*
 * Command-line entry point that installs or uninstalls the product in every CAD host listed by an
 * InstallerDataProvider reading from the executable's own folder. GetCadInstallers builds one
 * Installer per ProductAssembly in the provider's transfer object. The classes at the end describe
 * that data: product assemblies, each with per-CAD information.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using ElmeRo.Installations;
using Newtonsoft.Json;

namespace ElmeRo
{
    public class Program
    {
        /// <summary>
        /// No argument or "I" installs, "U" uninstalls, and any other first argument does nothing.
        /// </summary>
        public static void Main(string[] args)
        {
            if (args.Length == 0 || args[0] == "I")
            {
                AppInstall();

                return;
            }
            if (args[0] == "U")
            {
                AppUninstall();
            }
        }

        private static void AppInstall()
        {
            try
            {
                string ownerLocation = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                IEnumerable<Installer> installers = GetCadInstallers(new InstallerDataProvider(ownerLocation));
                foreach (Installer installer in installers)
                {
                    installer.Install(ownerLocation);
                }
                // GetCadInstallers returns a lazy Select, so this First() builds a new Installer
                // rather than reusing one from the loop. It throws if there are no assemblies or
                // no information entries, and only AcadLoaderException is caught here.
                string command = installers.First().Dlls.First().CadCommand;

                MessageBox.Show(string.Format("Η εγκατάσταση ολοκληρώθηκε επιτυχώς. Ανοίξτε το CAD και πληκτρολογήστε {0} για να φορτωθεί το αντίστοιχο μενού", command), "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            catch (AcadLoaderException er)
            {
                MessageBox.Show("Παρουσιάστηκε πρόβλημα εγκατάστασης. Κωδικός σφάλματος: " + er.ErrCode);
            }
        }
        private static void AppUninstall()
        {
            var assemblyDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            var installers = GetCadInstallers(new InstallerDataProvider(assemblyDir));
            foreach (Installer installer in installers)
                installer.Uninstall(installer.ProductName);
        }

        /// <summary>
        /// Each enumeration of the result creates fresh Installer objects, all sharing the same
        /// installation folder.
        /// </summary>
        internal static IEnumerable<Installer> GetCadInstallers(IInstallerDataProvider provider)
        {
            string folder = provider.GetInstallationFolder();
            return provider.GetTransferObject().ProductAssemblies.Select(p => new Installer(folder, p));
        }


    }

    public class DataTransferObject
    {
        public ProductAssembly[] ProductAssemblies { get; set; }
    }

    public class ProductAssembly : IProductAssembly
    {
        public string Name { get; set; }
        public Information[] Information { get; set; }

    }
    public class Information : IInformation
    {
        public string Version { get; set; }
        public string CadApp { get; set; }
        public string Path { get; set; }
        public string CadCommand { get; set; }
        /// <summary>
        /// Carried per CAD entry alongside version, application, path and command.
        /// </summary>
        public int LOADCTRLS { get; set; }
    }
}
