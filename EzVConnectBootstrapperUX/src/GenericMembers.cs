using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace EzVConnectBootstrapperUX
{
    /// <summary>
    /// Package facts for the view model. The Burn engine writes BootstrapperApplicationData.xml into
    /// the folder it loads this assembly from, with one WixPackageProperties element per package of
    /// the bundle.
    /// </summary>
    public static class GenericMembers
    {
        private static readonly XNamespace dataNamespace = "http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData";
        private static XElement[] packages;

        private static XElement GetPackage(string packageId)
        {
            if (packages == null)
            {
                string folder = Path.GetDirectoryName(typeof(GenericMembers).Assembly.Location);
                packages = XDocument.Load(Path.Combine(folder, "BootstrapperApplicationData.xml")).Root
                    .Elements(dataNamespace + "WixPackageProperties").ToArray();
            }
            return packages.FirstOrDefault(p => (string)p.Attribute("Package") == packageId);
        }

        /// <summary>
        /// The display name the bundle gives the package. An id that names no package (a
        /// container) stands for itself.
        /// </summary>
        public static string GetPackageDisplayName(string packageId)
        {
            return (string)GetPackage(packageId)?.Attribute("DisplayName") ?? packageId;
        }

        /// <summary>
        /// The suite's two programs, the add-in and the Connect application, are its vital
        /// packages (MainViewModel counts them against 2). Prerequisites are not.
        /// </summary>
        public static bool IsVitalPackage(string packageId)
        {
            string displayName = GetPackageDisplayName(packageId);
            return displayName.Equals("EZ-VOTE", StringComparison.OrdinalIgnoreCase)
                || displayName.Equals("EZ-VOTE Connect", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// The installed Connect application, in the suite's folder under Program Files (x86).
        /// </summary>
        public static string GetCloudeVoteExePath()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86),
                "Dorravo", "EZ-VOTE Connect Suite", "EZ-VOTE Connect", "EZVOTEConnect.exe");
        }
    }
}
