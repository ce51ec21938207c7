using System;
using System.Runtime.InteropServices;

namespace Fenlefen.News.Client {
    /// <summary>
    /// Removes an assembly from the global assembly cache through fusion's IAssemblyCache
    /// (Webinterface.cs). Where fusion.dll does not exist (Mono) there is no such cache: the call
    /// throws DllNotFoundException, which GetVersionPartToFolder's catch takes before it deletes the
    /// old client folder.
    /// </summary>
    internal class FusionInstall
    {
        [DllImport("fusion.dll")]
        private static extern int CreateAssemblyCache(out IAssemblyCache ppAsmCache, uint dwReserved);

        /// <summary>
        /// Returns the uninstall disposition (1 uninstalled, 2 still in use, 3 already uninstalled);
        /// a failing HRESULT throws.
        /// </summary>
        internal static uint RemoveAssemblyFromCache(string assemblyName)
        {
            IAssemblyCache cache;
            Marshal.ThrowExceptionForHR(CreateAssemblyCache(out cache, 0));
            uint disposition;
            Marshal.ThrowExceptionForHR(cache.UninstallAssembly(0, assemblyName, IntPtr.Zero, out disposition));
            return disposition;
        }
    }
}
