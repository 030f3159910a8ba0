// Stand-in for the licence manager (Seldavik.LicenseManager): it always refuses. No licence file,
// key or setting makes it accept one.
namespace Seldavik.LicenseManager
{
    public class SeldavikLicense
    {
        public SeldavikLicense(string publicKey)
        {
        }

        public bool ReadLicenseFromFile(string licenseFileName)
        {
            return false;
        }

        public Entities.LicenseInfo GetLicenseInformation()
        {
            return null;
        }
    }
}

namespace Seldavik.LicenseManager.Entities
{
    public class LicenseInfo
    {
        public bool IsEvaluationLicense { get; set; }
        public EvaluationInfo EvaluationInfo { get; set; }
    }

    public class EvaluationInfo
    {
        public int MaxEvaluationDays { get; set; }
        public int CurrentEvaluationDays { get; set; }
    }
}
