/*
 * Wraps one Information entry together with the installation folder and product name, exposing
 * read-only values and tests of which CAD program the entry targets. Installer uses these tests to
 * choose between registry setup and a folder-copy install for each entry.
 */
using System;
using System.IO;

namespace ElmeRo.Installations
{
    public class DllInformation : IDllInformation
    {
        /// <summary>
        /// Set only by the constructor; the base that DllInstallationPath joins SimplePath onto.
        /// </summary>
        private readonly String _installationFolder;

        public String Version { get; }
        public String CadProgram { get; }
        public String SimplePath { get; }
        public String ProductName { get; }
        public String CadCommand { get; }
        public Int32 LOADCTRLS { get; }

        /// <summary>
        /// Recomputed on each read: folder C:\Inst and SimplePath x\a.dll give C:\Inst\x\a.dll, but
        /// a rooted SimplePath makes Path.Combine return SimplePath alone.
        /// </summary>
        public String DllInstallationPath
        {
            get 
            { 
                return Path.Combine(_installationFolder, SimplePath);
            }
        }

        /// <summary>
        /// Takes the values of info at construction; later changes to info do not show here, since
        /// every property is getter-only.
        /// </summary>
        internal DllInformation(String installationFolder, Information info, String productName)
        {
            _installationFolder = installationFolder;

            Version = info.Version;
            CadProgram = info.CadApp;
            SimplePath = info.Path;
            ProductName = productName;
            CadCommand = info.CadCommand;
            LOADCTRLS = info.LOADCTRLS;
        }

        /// <summary>
        /// True sends this entry through RegistryEditor in Installer instead of the folder-copy
        /// helpers.
        /// </summary>
        public Boolean SupportsRegistryEditor()
        {
            return IsAcad() || IsZwcad() || IsGstarCAD();
        }

        public Boolean IsAcad()
        {
            // Case-insensitive exact match by upper-casing both sides; a null CadProgram throws
            // NullReferenceException.
            return CadProgram.ToUpper() == "Autocad".ToUpper();
        }

        public Boolean IsZwcad()
        {
            return CadProgram.ToUpper() == "Zwcad".ToUpper();
        }
		public Boolean IsProgeCad()
		{
			// Matches only these three fixed names; any other name returns false.
			return
			CadProgram.ToUpper() == "Progecad2020".ToUpper() ||
			CadProgram.ToUpper() == "Progecad2022".ToUpper() ||
			CadProgram.ToUpper() == "Progecad2024".ToUpper();
		}

		public Boolean IsAcad2012()
        {
            // Version must equal the text exactly, so 2012 matches but 2012.1 does not.
            return IsAcad() && Version.ToUpper() == "2012".ToUpper();
        }

        public Boolean IsAcad2013()
        {
            return IsAcad() && Version.ToUpper() == "2013".ToUpper();
        }
		public Boolean IsActCAD()
		{
			// Case-sensitive prefix tests, unlike the ToUpper checks above: extra text after the
			// year still matches, different casing does not.
			return CadProgram.StartsWith("ActCAD2022") ||
			CadProgram.StartsWith("ActCAD2023") ||
			CadProgram.StartsWith("ActCAD2024");
		}
		public Boolean IsActCAD2022()
		{
			return CadProgram.StartsWith("ActCAD2022");
		}
		public Boolean IsGstarCAD()
        {
            return CadProgram.StartsWith("Gstarcad");
        }
    }
}
