using Seldavik.LicenseManager;
using Seldavik.LicenseManager.Entities;
using System;
using System.IO;
using System.Reflection;

namespace MileTra
{
    /// <summary>
    /// Checks for valid SELDAVIKLicense 
    /// </summary>
    public static class LicenseChecker
    {
        private const string DEFAULTLICENSEFILESEARCHPATTERN = "*.license";

        /// <summary>
        /// attention: do not change this key, all public licenses depend on it.
        /// </summary>
        private const string PRIVATELICENSESTRING = "AMAAMACud7G+uHUAIZUI9quU2KxCL31Ghq73TF6IQDkHKUeirmpJjmqvsPQyEjyJCVDo+wUDAAEAAQ==";
        
        /// <summary>
        /// Checks for valid SELDAVIK-License
        /// </summary>
        /// <param name="licenseInfo">On output: returns the licenseInformation for use of license depended features like the productNumber</param>
        /// <param name="licenseFileName">the path of the license file</param>
        /// <returns>a boolean: true: license is valid, false: no valid license</returns>
        public static bool CheckLicense(out LicenseInfo licenseInfo, string licenseFileName = "")
        {
            // Stays false unless a file is checked and passes, so an empty folder or a bad path
            // yields false.
            bool LicenseIsValid = false;
            licenseInfo = null;
            // if no filedir was set than we search next to the assembly
            if (String.IsNullOrWhiteSpace(licenseFileName))
            {
                var asmDir = GetDirectoryOfAssembly();
                // Only files ending in .license next to the assembly are candidates, and their
                // order is not guaranteed.
                var licenseFiles = Directory.GetFiles(asmDir, DEFAULTLICENSEFILESEARCHPATTERN);
                if (licenseFiles.Length == 0)
                {
                    LicenseIsValid = false;
                }
                else
                {
                    foreach (var filedir in licenseFiles)
                    {
                        // The first valid file wins. If none is valid, licenseInfo keeps whatever
                        // the last file checked produced, which may be null.
                        LicenseIsValid = CheckLicenseFile(filedir, out licenseInfo);
                        if (LicenseIsValid == true)
                        {
                            break;
                        }
                    }
                }
            }
            else
            {
                LicenseIsValid = CheckLicenseFile(licenseFileName, out licenseInfo);
            }
            return LicenseIsValid;
        }

        private static string GetDirectoryOfAssembly()
        {
            // CodeBase is a file URI, and LocalPath turns it into a file-system path before the
            // directory is taken.
            var assemblyLocation = new Uri(Assembly.GetAssembly(typeof(LicenseChecker)).CodeBase);
            return Path.GetDirectoryName(assemblyLocation.LocalPath);
        }

        private static bool CheckLicenseFile(string licenseFileName, out LicenseInfo licenseInfo)
        {
            bool LicenseIsValid = false;
            try
            {
                // Licence files are checked against this key, so changing it rejects every licence
                // already issued.
                var license = new SeldavikLicense(PRIVATELICENSESTRING);
                LicenseIsValid = license.ReadLicenseFromFile(licenseFileName);
                // Licence information is read even when the file did not validate.
                licenseInfo = license.GetLicenseInformation();
            }
            catch (Exception)
            {
                // Any failure while reading or checking counts as no licence and clears the
                // output.
                licenseInfo = null;
                LicenseIsValid = false;
            }
            return LicenseIsValid;
        }
    }
}
