// Stand-in for ArcGIS ESRI.ArcGIS (ArcGIS Engine 10): binding the process to an installed ArcGIS
// runtime. Here the runtime is this assembly, so any product binds; licensing is AoInitialize's.
namespace ESRI.ArcGIS
{
    public enum ProductCode
    {
        Engine = 1,
        ArcView = 2,
        EngineOrDesktop = 3
    }

    public class RuntimeInfo
    {
        internal RuntimeInfo(ProductCode product) { Product = product; }
        public ProductCode Product { get; private set; }
    }

    public static class RuntimeManager
    {
        /// <summary>The runtime bound last; null before any Bind.</summary>
        public static RuntimeInfo ActiveRuntime { get; private set; }

        public static bool Bind(ProductCode product)
        {
            ActiveRuntime = new RuntimeInfo(product);
            return true;
        }
    }
}
