// Stand-in for ArcGIS ESRI.ArcGIS.esriSystem: licence initialisation (a licence server that always
// refuses) and UID.
namespace ESRI.ArcGIS.esriSystem
{
    public enum esriLicenseProductCode
    {
        esriLicenseProductCodeBasic,
        esriLicenseProductCodeStandard,
        esriLicenseProductCodeAdvanced
    }

    public enum esriLicenseStatus
    {
        esriLicenseAvailable,
        esriLicenseUnavailable,
        esriLicenseNotLicensed
    }

    public interface IAoInitialize
    {
        esriLicenseStatus IsProductCodeAvailable(esriLicenseProductCode productCode);
        esriLicenseStatus Initialize(esriLicenseProductCode productCode);
    }

    /// <summary>The licence server stand-in: no product is ever available or initialised.</summary>
    public class AoInitializeClass : IAoInitialize
    {
        public esriLicenseStatus IsProductCodeAvailable(esriLicenseProductCode productCode)
        {
            return esriLicenseStatus.esriLicenseUnavailable;
        }

        public esriLicenseStatus Initialize(esriLicenseProductCode productCode)
        {
            return esriLicenseStatus.esriLicenseUnavailable;
        }
    }

    /// <summary>A class or interface identifier, "{guid}" in Value.</summary>
    public class UID
    {
        public object Value { get; set; }
    }
}
