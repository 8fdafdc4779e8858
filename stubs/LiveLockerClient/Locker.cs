// Stand-in for the licence client Sydevex.LiveLockerClient.AppCode.Locker. Its licence server can't be had
// here, so no licence is ever active: every unlock is refused and no key, setting or start passes it.
using System;

namespace Sydevex.LiveLockerClient.AppCode
{
    public class Locker
    {
        public const string NoLicenceMessage = "No active licence: this application is not activated on this computer.";

        /// <summary>The licence holder's details; empty while no licence is active.</summary>
        public class LicenseInfo
        {
            public string VatId { get; internal set; } = "";
            public string Sn { get; internal set; } = "";
        }

        public LicenseInfo Info { get; } = new LicenseInfo();

        private Locker() { }

        public static Locker CreateLocker() => new Locker();

        /// <summary>Refuses: there is no licence to unlock the application with.</summary>
        public bool UnlockApplication()
        {
            Console.WriteLine(NoLicenceMessage);
            return false;
        }

        /// <summary>Refuses: no licence, so no version is unlocked.</summary>
        public static bool UnlockVersion() => false;

        public void ShowLicenseInformation()
        {
            Console.WriteLine("Licence information: " + NoLicenceMessage);
        }
    }
}
