// Stand-in for the licence server client (Bentley.SelectServer.Client): no licence server can be had here, so
// every request for a licence is refused. The attribute calls keep the state a caller sets.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;

namespace Bentley.SelectServer.Client
{
    public enum PlatformType { Desktop, Server }

    public class LicenseRefusedException : Exception
    {
        public LicenseRefusedException(string message) : base(message) { }
    }

    public static class LicenseClient
    {
        public const int LICCLIENT_DURATION_Server = 2;

        private class Attributes { public string Locale; public PlatformType Platform; public string Version; }
        private static readonly Dictionary<IntPtr, Attributes> s_attributes = new Dictionary<IntPtr, Attributes>();
        private static int s_next = 1;

        public static void InitClientAttributesStruct(ref IntPtr attributes)
        {
            attributes = new IntPtr(s_next++);
            s_attributes[attributes] = new Attributes();
        }
        public static void FreeClientAttributesStruct(ref IntPtr attributes) { s_attributes.Remove(attributes); attributes = IntPtr.Zero; }
        public static string GetCurrentUIMessageLanguage() { return CultureInfo.CurrentUICulture.Name; }
        public static void SetLocale(IntPtr attributes, string locale) { s_attributes[attributes].Locale = locale; }
        public static void SetPlatformType(IntPtr attributes, PlatformType platform) { s_attributes[attributes].Platform = platform; }
        public static void SetPlatformVersion(IntPtr attributes, string version) { s_attributes[attributes].Version = version; }

        /// <summary>Asks the licence server for a licence: there is none, so the request is always refused.</summary>
        public static void StartClientLicense(int productCode, string productVersion, int duration, string host,
            string user, string machine, string feature, string project, string activity, IntPtr attributes)
        {
            throw new LicenseRefusedException(string.Format(CultureInfo.InvariantCulture,
                "No licence for product {0} version {1} on {2}: no licence server grants it", productCode, productVersion, host));
        }
    }
}
