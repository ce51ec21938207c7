/*
 * Declares a COM interface, imported by GUID and based on IUnknown, for installing assemblies from
 * a manifest path, uninstalling or querying them by name, and creating cache items and scavengers.
 * Each method returns the native HRESULT as an int rather than throwing, so callers must check it.
 */
using System;
using System.Runtime.InteropServices;

namespace Fenlefen.News.Client {
    [InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown),
     ComImport,
     Guid("e707dcde-d1cd-11d2-bab9-00c04f8eceae")]
    interface IAssemblyCache
    {
        /// <summary>
        /// Calls bind by vtable slot, so these methods must stay in this order; reordering them
        /// would invoke the wrong native entry.
        /// </summary>
        [PreserveSig()]
        int UninstallAssembly(
            [In, MarshalAs(UnmanagedType.U4)] uint dwFlags,
            [In, MarshalAs(UnmanagedType.LPWStr)] String pszAssemblyName,
            /* [in] */ IntPtr pvReserved, /* [out] */
            [Out, MarshalAs(UnmanagedType.U4)] out uint pulDisposition
        );

        [PreserveSig()]
        int QueryAssemblyInfo(
            [In, MarshalAs(UnmanagedType.U4)] uint dwFlags,
            [In, MarshalAs(UnmanagedType.LPWStr)] String pszAssemblyName,
            /* [in out] */ IntPtr pAsmInfo
        );

        [PreserveSig]
        int CreateAssemblyCacheItem(
            [In, MarshalAs(UnmanagedType.U4)] uint dwFlags,
            IntPtr pvReserved,
            /* [out] */ out IntPtr ppAsmItem,
            [In, MarshalAs(UnmanagedType.LPWStr)]  String pszAssemblyName
        );

        [PreserveSig]
        int CreateAssemblyScavenger(
            out object ppAsmScavenger
        );

        [PreserveSig()]
        int InstallAssembly(
            [In, MarshalAs(UnmanagedType.U4)] uint dwFlags,
            [In, MarshalAs(UnmanagedType.LPWStr)] String pszManifestFilePath,
            /* [unique][in] */
            IntPtr pvReserved
        );
    }
}
