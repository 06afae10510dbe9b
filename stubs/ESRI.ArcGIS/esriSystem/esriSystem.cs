// Stand-in for ArcGIS ESRI.ArcGIS.esriSystem: licence initialisation (a licence server that always
// refuses) and UID.
// The product codes are non-zero: InitializedProduct answers 0 while no product is initialised.
namespace ESRI.ArcGIS.esriSystem
{
    public enum esriLicenseProductCode
    {
        esriLicenseProductCodeEngine = 10,
        esriLicenseProductCodeEngineGeoDB = 20,
        esriLicenseProductCodeArcServer = 30,
        esriLicenseProductCodeBasic = 40,
        esriLicenseProductCodeStandard = 50,
        esriLicenseProductCodeAdvanced = 60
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
        esriLicenseProductCode InitializedProduct();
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

        public esriLicenseProductCode InitializedProduct()
        {
            return 0;
        }
    }

    /// <summary>The ArcGIS Engine 10 name of the same licence initialisation.</summary>
    public class AoInitialize : AoInitializeClass { }

    /// <summary>A class or interface identifier, "{guid}" in Value.</summary>
    public class UID
    {
        public object Value { get; set; }
    }
}
