// Stand-in for the update client SydevexCadInstallationCommons.Updater. There is no update server here:
// it finds no update and changes nothing.
using System.Reflection;

namespace SydevexCadInstallationCommons
{
    public class Updater
    {
        public string Product { get; }
        public string UpdateXmlFolder { get; private set; }
        public Assembly Assembly { get; private set; }

        public Updater(string product)
        {
            Product = product;
        }

        public Updater SetUpdateXmlFolder(string folder)
        {
            UpdateXmlFolder = folder;
            return this;
        }

        public Updater SetupAssembly(Assembly assembly)
        {
            Assembly = assembly;
            return this;
        }

        /// <summary>Looks for an update and installs none: returns false, no update was found.</summary>
        public bool CheckAndUpdateSilent() => false;
    }
}
