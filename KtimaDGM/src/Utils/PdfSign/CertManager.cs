/*
 * Opens the current user's My, AddressBook and TrustedPeople certificate stores read-only and
 * lists the certificates of whichever store a caller picks from them. The returned stores are left
 * open, and closing them is up to the caller.
 */
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography.X509Certificates;

namespace Utils.PdfSign
{
    /// <summary>
    /// The certificate stores of the current user and the certificates in them, for signing.
    /// </summary>
    public static class CertManager
    {
        public static List<X509Store> GetCertStores()
        {
            var stores = new List<X509Store>();
            foreach (StoreName name in new[] { StoreName.My, StoreName.AddressBook, StoreName.TrustedPeople })
            {
                var store = new X509Store(name, StoreLocation.CurrentUser);
                store.Open(OpenFlags.ReadOnly);
                stores.Add(store);
            }
            return stores;
        }

        public static List<X509Certificate2> GetCerts(X509Store store)
        {
            // A null store gives an empty list instead of an exception.
            if (store == null)
                return new List<X509Certificate2>();
            return store.Certificates.Cast<X509Certificate2>().ToList();
        }
    }
}
