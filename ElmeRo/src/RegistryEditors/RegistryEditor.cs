/*
 * Registers and unregisters a plugin DLL with several CAD programs by writing and deleting keys
 * under HKEY_CURRENT_USER. For the program reported by the IDllInformation passed in,
 * GetReleaseSubKeys and GetReleaseApplicationsKeys walk that vendor's registry tree, filter
 * release and profile subkey names, and build the key paths to use. SetupRegistry hands each
 * plugin path to CreatePluginRegistries, which also writes the command names pulled lazily from
 * the DLL through Commands. DeleteRegistry removes the product's subtree from each Applications
 * key. The path queries are deferred, so most registry reads happen while the caller iterates
 * them.
 */
using System.Windows.Forms;
using Microsoft.Win32;
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using ElmeRo.Installations;

namespace ElmeRo.RegistryEditors
{
    internal class RegistryEditor
    {
        /// <summary>
        /// Vendor roots, relative to HKEY_CURRENT_USER; every path built below starts from one of
        /// these.
        /// </summary>
        private static readonly string _acadRegistryRoot = @"Software\Autodesk\AutoCAD";
        private static readonly string _zwcadRegistryRoot = @"Software\ZWSOFT\ZWCAD";
        private static readonly string _zwcadMRegistryRoot = @"Software\ZWSOFT\ZWCADM";
        private static readonly string _progecadRegistryRoot = @"Software\PSOFT\progeCAD x64";
        private static readonly string _gstarcadRegistryRoot = @"Software\Gstarsoft\GstarCAD";
        /// <summary>
        /// AutoCAD release keys whose version is at most 18.2 go to the 2012 group, and higher ones
        /// go to the 2013 group.
        /// </summary>
        private static readonly Version _acadVersion2012 = new Version("18.2");
        /// <summary>
        /// These are compared for equality with the number in progeCAD release keys, so only keys
        /// such as R20 or R22 can match.
        /// </summary>
        private static readonly Version _progeCADVersion2022 = new Version("22.0");
        private static readonly Version _progeCADVersion2020 = new Version("20.0");

        private readonly IDllInformation _dllInfo;

        private static readonly RegistryKey _regCurrentUser = Registry.CurrentUser;
        /// <summary>
        /// Cache filled by the Commands getter; an empty list means it has not been loaded yet.
        /// </summary>
        private List<string> _commandsNames = new List<string>();

        internal List<string> Commands
        {
            get
            {
                // Loads only while the cache is empty, so if the DLL yields no commands, the
                // extraction runs again on every access.
                if (_commandsNames.Count == 0)
                {
                    // Path.Combine with a single argument returns that path unchanged.
                    var dll = Path.Combine(_dllInfo.DllInstallationPath);
                    _commandsNames = CadCommandExtractor.GetCommands(dll).ToList();
                }
                return _commandsNames;
            }
        }


        public RegistryEditor(IDllInformation dllInfo)
        {
            _dllInfo = dllInfo;
        }

        /// <summary>
        /// Returns false when the DLL info doesn't support registry editing and true once all
        /// discovered keys are processed; on the general path it returns false after showing the
        /// exception message.
        /// </summary>
        public bool SetupRegistry()
        {
            if (!_dllInfo.SupportsRegistryEditor())
                return false;
            // For these two progeCAD names, each discovered Config key is opened or created and
            // its HELPPREFIX value is read; CreatePluginRegistries is not called.
            if (_dllInfo.CadProgram == "Progecad2020" || _dllInfo.CadProgram == "Progecad2022")
            {
                foreach (var key in GetReleaseSubKeys())
                {
                    RegistryKey processKey = _regCurrentUser.CreateSubKey(key);
                    var t = processKey.GetValue("HELPPREFIX");
                }
                return true;
            }
            else
            {
                try
                {
                    // GetReleaseSubKeys is deferred, so exceptions raised while reading the
                    // registry during enumeration also land in the catch below.
                    foreach (var key in GetReleaseSubKeys())
                    {
                        CreatePluginRegistries(key);
                    }
                    return true;
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
                return false;
            }
        }

        /// <summary>
        /// Returns true even when no Applications key is found, and false, without any message, on
        /// any exception.
        /// </summary>
        public bool DeleteRegistry()
        {
            if (!_dllInfo.SupportsRegistryEditor())
                return false;
            // This is an exact comparison, so the names Progecad2020 and Progecad2022 tested in
            // SetupRegistry don't match it.
            if (_dllInfo.CadProgram == "Progecad")
                return true;
            try
            {
                foreach (var key in GetReleaseApplicationsKeys())
                {
                    // The key is opened writable because DeleteSubKeyTree needs write access;
                    // missing Applications keys are skipped, and the false argument makes a
                    // missing product subtree a no-op instead of an error.
                    using (var registryKey = _regCurrentUser.OpenSubKey(key, true))
                    {
                        if (registryKey != null)
                            registryKey.DeleteSubKeyTree(_dllInfo.ProductName, false);
                    }
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// A missing AutoCAD root gives an empty sequence; the kept names are R, two digits, a dot
        /// and one digit, such as R18.2.
        /// </summary>
        private static IEnumerable<string> GetAcadReleaseKeys()
        {
            return _regCurrentUser
                .OpenSubKey(_acadRegistryRoot)
                ?.GetSubKeyNames()
                .Where(key => Regex.Match(key, @"^R\d\d\.\d{1}$", RegexOptions.IgnoreCase).Success) ?? Enumerable.Empty<string>();
        }

        private static IEnumerable<string> GetAcadReleaseKeys_2012()
        {
            // Strips the leading R and parses the rest: R18.2 gives 18.2, which is <= 18.2 and
            // lands here, while R19.0 gives 19.0 and goes to the 2013 list.
            return GetAcadReleaseKeys().Where(key => new Version(key.Substring(1, key.Length - 1)) <= _acadVersion2012);
        }

        private static IEnumerable<string> GetAcadReleaseKeys_2013()
        {
            return GetAcadReleaseKeys().Where(key => new Version(key.Substring(1, key.Length - 1)) > _acadVersion2012);
        }

        /// <summary>
        /// Builds one full plugin path per profile subkey named ACAD-, then any four characters, a
        /// colon and three digits; the release key must exist, because OpenSubKey's result is used
        /// without a null check.
        /// </summary>
        private IEnumerable<string> GetAcadReleaseSubKeysPaths(string releaseKey)
        {
            var acadSubKey = Path.Combine(_acadRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(acadSubKey)
                .GetSubKeyNames()
                .Where(key => Regex.Match(key, @"^ACAD-....:\d\d\d{1}$", RegexOptions.IgnoreCase).Success)
                .Select(key => Path.Combine(_acadRegistryRoot, releaseKey, key, "Applications", _dllInfo.ProductName));
        }

        /// <summary>
        /// Uses the same profile filter as above but stops at the Applications key, which
        /// DeleteRegistry uses as the parent to delete from.
        /// </summary>
        private IEnumerable<string> GetAcadApplicationsSubKeysPath(string releaseKey)
        {
            var acadSubKey = Path.Combine(_acadRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(acadSubKey)
                .GetSubKeyNames()
                .Where(key => Regex.Match(key, @"^ACAD-....:\d\d\d{1}$", RegexOptions.IgnoreCase).Success)
                .Select(key => Path.Combine(_acadRegistryRoot, releaseKey, key, "Applications"));
        }


        /// <summary>
        /// Keeps only integer names of 2019 or later, so 2018 and non-numeric names are dropped and
        /// 2024 is kept; callers check that the root exists first.
        /// </summary>
        private IEnumerable<string> GetZwcadReleaseKeys(string zwcadRegistryRoot)
        {
            return _regCurrentUser
                .OpenSubKey(zwcadRegistryRoot)
                .GetSubKeyNames()
                .Where(key => int.TryParse(key, out var year) && year >= 2019);
        }

        /// <summary>
        /// Unlike AutoCAD, every child of a ZWCAD release is taken as a profile, with no name
        /// filter.
        /// </summary>
        private IEnumerable<string> GetZwcadReleaseSubKeys(string releaseKey, string zwcadRegistryRoot)
        {
            var zwcadReleaseSubKey = Path.Combine(zwcadRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(zwcadReleaseSubKey)
                .GetSubKeyNames()
                .Select(key => Path.Combine(zwcadRegistryRoot, releaseKey, key, "Applications", _dllInfo.ProductName));
        }

        private IEnumerable<string> GetZwcadApplicationsReleaseSubKey(string releaseKey, string zwcadRegistryRoot)
        {
            var zwcadReleaseSubKey = Path.Combine(zwcadRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(zwcadReleaseSubKey)
                .GetSubKeyNames()
                .Select(key => Path.Combine(zwcadRegistryRoot, releaseKey, key, "Applications"));
        }

        /// <summary>
        /// Keeps release keys starting with R24 in any letter case; a missing root yields an empty
        /// sequence.
        /// </summary>
        private static IEnumerable<string> GetGstarcadReleaseKeys()
        {
            return _regCurrentUser
                .OpenSubKey(_gstarcadRegistryRoot)
                ?.GetSubKeyNames()
                .Where(key => key.StartsWith("R24", StringComparison.OrdinalIgnoreCase)) ?? Enumerable.Empty<string>();

        }


        /// <summary>
        /// Only the en-WW child of a release counts, matched case-insensitively, so each release
        /// gives at most one path.
        /// </summary>
        private IEnumerable<string> GetGstarcadApplicationsSubKeysPath(string releaseKey)
        {
            var gstarcadSubKey = Path.Combine(_gstarcadRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(gstarcadSubKey)
                .GetSubKeyNames()
                .Where(key => string.Equals(key, "en-WW", StringComparison.OrdinalIgnoreCase))
                .Select(key => Path.Combine(_gstarcadRegistryRoot, releaseKey, key, "Applications"));
        }


        private IEnumerable<string> GetGstarcadReleaseSubKeysPaths(string releaseKey)
        {
            var gstarcadSubKey = Path.Combine(_gstarcadRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(gstarcadSubKey)
                .GetSubKeyNames()
                .Where(key => string.Equals(key, "en-WW", StringComparison.OrdinalIgnoreCase))
                .Select(key => Path.Combine(_gstarcadRegistryRoot, releaseKey, key, "Applications", _dllInfo.ProductName));
        }

        /// <summary>
        /// Keeps names made of R followed by two digits, such as R20; the progeCAD root must exist,
        /// since OpenSubKey's result isn't null-checked.
        /// </summary>
        private static IEnumerable<string> GetProgeCADReleaseKeys()
        {
            return _regCurrentUser
                .OpenSubKey(_progecadRegistryRoot)
                .GetSubKeyNames()
                .Where(key => Regex.Match(key, @"^^R\d\d{1}$", RegexOptions.IgnoreCase).Success);
        }

        private static IEnumerable<string> GetProgeCADReleaseKeys(Version progeCADVersion)
        {
            var subKeys = GetProgeCADReleaseKeys();
            // Drops the R and appends .0, so R22 becomes 22.0 and matches only the 2022 version.
            return subKeys.Where(key => new Version($"{key.Substring(1, subKeys.First().Length - 1)}.0") == progeCADVersion);
        }
        /// <summary>
        /// progeCAD paths end at Profiles\Default\Config under each progeCAD-PRO:ENG profile rather
        /// than at an Applications key.
        /// </summary>
        private static IEnumerable<string> GetProgeCADSubfolderKeys(string releaseKey)
        {
            var progeCADSubKey = Path.Combine(_progecadRegistryRoot, releaseKey);
            return _regCurrentUser
                .OpenSubKey(progeCADSubKey)
                .GetSubKeyNames()
                .Where(key => Regex.Match(key, @"^progeCAD-PRO:ENG{1}$", RegexOptions.IgnoreCase).Success)
                .Select(key => Path.Combine(_progecadRegistryRoot, releaseKey, key, "Profiles", "Default", "Config"));
        }

        /// <summary>
        /// The first matching program check wins, so the order of these tests decides the vendor
        /// when several could match; any other program gets an empty sequence.
        /// </summary>
        private IEnumerable<string> GetReleaseSubKeys()
        {
            IEnumerable<string> zwcadSubKeys = new List<string>();
            if (_dllInfo.IsAcad2012())
            {
                return GetAcadReleaseKeys_2012().SelectMany(r => GetAcadReleaseSubKeysPaths(r));
            }
            if (_dllInfo.IsAcad2013())
            {
                return GetAcadReleaseKeys_2013().SelectMany(r => GetAcadReleaseSubKeysPaths(r));
            }
            if (_dllInfo.IsGstarCAD())
            {

                return GetGstarcadReleaseKeys().SelectMany(r => GetGstarcadReleaseSubKeysPaths(r));
            }
            if (_dllInfo.IsZwcad())
            {
                // Each ZWCAD root is checked before querying because GetZwcadReleaseKeys doesn't
                // guard against a missing root; paths from both roots are concatenated.
                if (_regCurrentUser.OpenSubKey(_zwcadRegistryRoot) != null)
                {
                    zwcadSubKeys = GetZwcadReleaseKeys(_zwcadRegistryRoot).SelectMany(r => GetZwcadReleaseSubKeys(r, _zwcadRegistryRoot));
                }
                if (_regCurrentUser.OpenSubKey(_zwcadMRegistryRoot) != null)
                {
                    var zwMkeys = GetZwcadReleaseKeys(_zwcadMRegistryRoot).SelectMany(r => GetZwcadReleaseSubKeys(r, _zwcadMRegistryRoot));
                    zwcadSubKeys = (zwcadSubKeys ?? Enumerable.Empty<string>()).Concat(zwMkeys ?? Enumerable.Empty<string>());
                }
                return zwcadSubKeys;
            }

            if (_dllInfo.IsProgeCad())
            {
                // The 2020 release paths are the default and are replaced by the 2022 ones when
                // the program name equals Progecad2022 ignoring case; the replaced query is never
                // enumerated, though its root key is still read when it is built.
                var progesubkeys2020 = GetProgeCADReleaseKeys(_progeCADVersion2020).SelectMany(r => GetProgeCADSubfolderKeys(r));
                if (_dllInfo.CadProgram.ToUpper() == "Progecad2022".ToUpper())
                {
                    progesubkeys2020 = GetProgeCADReleaseKeys(_progeCADVersion2022).SelectMany(r => GetProgeCADSubfolderKeys(r));
                }

                return progesubkeys2020;
            }
            return Enumerable.Empty<string>();
        }

        /// <summary>
        /// Mirrors GetReleaseSubKeys but yields the Applications parents; there is no progeCAD
        /// branch here, so progeCAD gets an empty sequence unless an earlier check matches.
        /// </summary>
        private IEnumerable<string> GetReleaseApplicationsKeys()
        {
            IEnumerable<string> applicationsSubkeys = new List<string>();
            if (_dllInfo.IsAcad2012())
            {
                return GetAcadReleaseKeys_2012().SelectMany(r => GetAcadApplicationsSubKeysPath(r));
            }
            if (_dllInfo.IsAcad2013())
            {
                return GetAcadReleaseKeys_2013().SelectMany(r => GetAcadApplicationsSubKeysPath(r));
            }
            if (_dllInfo.IsGstarCAD())
            {
                return GetGstarcadReleaseKeys().SelectMany(r => GetGstarcadApplicationsSubKeysPath(r));
            }
            if (_dllInfo.IsZwcad())
            {
                if (_regCurrentUser.OpenSubKey(_zwcadRegistryRoot) != null)
                {
                    applicationsSubkeys = GetZwcadReleaseKeys(_zwcadRegistryRoot).SelectMany(r => GetZwcadApplicationsReleaseSubKey(r, _zwcadRegistryRoot));
                }
                if (_regCurrentUser.OpenSubKey(_zwcadMRegistryRoot) != null)
                {
                    var mkeyssubkeys = GetZwcadReleaseKeys(_zwcadMRegistryRoot).SelectMany(r => GetZwcadApplicationsReleaseSubKey(r, _zwcadMRegistryRoot));
                    applicationsSubkeys = (applicationsSubkeys ?? Enumerable.Empty<string>()).Concat(mkeyssubkeys ?? Enumerable.Empty<string>());
                }
                return applicationsSubkeys;
            }
            return Enumerable.Empty<string>();
        }

        /// <summary>
        /// Writes one plugin entry: the product name as both value name and data, LOADCTRLS as a
        /// DWord from the DLL info, MANAGED as 1, a description, and the DLL path as LOADER.
        /// CreateSubKey opens the key if it already exists, so a rerun overwrites the values.
        /// </summary>
        private void CreatePluginRegistries(string pluginPath)
        {
            RegistryKey pluginSubKey = _regCurrentUser.CreateSubKey(pluginPath);
            pluginSubKey.SetValue(_dllInfo.ProductName, _dllInfo.ProductName);
            pluginSubKey.SetValue("LOADCTRLS", _dllInfo.LOADCTRLS, RegistryValueKind.DWord);
            pluginSubKey.SetValue("MANAGED", 1, RegistryValueKind.DWord);
            pluginSubKey.SetValue("DESCRIPTION", _dllInfo.ProductName);
            pluginSubKey.SetValue("LOADER", _dllInfo.DllInstallationPath);
            // Each command name becomes a value whose name and data are both the command; reading
            // Commands here may trigger extraction from the DLL.
            RegistryKey commandKey = _regCurrentUser.CreateSubKey(Path.Combine(pluginPath, "Commands"));
            Commands.ForEach(cm =>
            {
                commandKey.SetValue(cm, cm);
            });
            // Adds a Groups subkey holding a single BT_CMDS value, whose name and data are the
            // same.
            RegistryKey groupsSubKey = _regCurrentUser.CreateSubKey(Path.Combine(pluginPath, "Groups"));
            groupsSubKey.SetValue("BT_CMDS", "BT_CMDS");
        }
    }
}
