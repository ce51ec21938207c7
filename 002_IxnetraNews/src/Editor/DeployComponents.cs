/*
 * Resolves assemblies the runtime cannot find by looking for a DLL named after the request's
 * simple name in this assembly's folder or one of its immediate subfolders. When that fails, it
 * looks for a module whose assemblyId appears in the name, downloads that module into its own
 * subfolder, registers any COM libraries there with regsvr32, and tries the load once more. The
 * constructor hooks this handler and adds a fixed list of entity types to
 * Serializator.ManagedTypes, so resolution only starts once an instance exists.
 */
namespace Ixnetra.News.Editor
{
  using System;
  using System.Reflection;
  using System.Runtime.InteropServices;
  using Ixnetra.News.ExceptionsManager;
  using System.IO;
  using System.Diagnostics;

  public class DeployComponents
  {
    [DllImport("kernel32.dll")]
    internal static extern IntPtr LoadLibrary(string dllname);

    [DllImport("kernel32.dll")]
    internal static extern IntPtr GetProcAddress(IntPtr hModule, string procname);

    [DllImport("kernel32.dll")]
    internal static extern void FreeLibrary(IntPtr mhod);

    public DeployComponents()
    {
      AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);

      // The Contains checks keep ManagedTypes free of duplicates when the constructor runs more
      // than once.
      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Entities.OlapCube)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Entities.OlapCube));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Entities.OlapServer)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Entities.OlapServer));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Entities.Folder)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Entities.Folder));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Olap.Helper.DimensionSelection)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Olap.Helper.DimensionSelection));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Entities.Folder)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Entities.Folder));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.UI.Controls.Report)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.UI.Controls.Report));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Entities.BaseStorageFileElement)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Entities.BaseStorageFileElement));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Olap.Helper.Functions.Scalar)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Olap.Helper.Functions.Scalar));

      if (!Ixnetra.News.Serializing.Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Olap.Helper.CalculatedMember)))
        Ixnetra.News.Serializing.Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Olap.Helper.CalculatedMember));
    }

    /// <summary>
    /// While set, any nested TryLoad returns null immediately, so a resolve event raised during
    /// Assembly.LoadFile does not start another load.
    /// </summary>
    private bool MySelf = false;

    private Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
    {
      int comma = args.Name.IndexOf(",");
      string componentName = comma < 0 ? args.Name : args.Name.Substring(0, comma);

      Assembly llamada = TryLoad(componentName);
      // The second load is attempted only after TryGet matched a module and fetched its files. A
      // null return leaves the runtime to report the failure.
      if (llamada == null && TryGet(componentName))
        llamada = TryLoad(componentName);

      return llamada;
    }

    private Assembly TryLoad(string name)
    {
      if (MySelf) return null;
      string assPath = GetPath();
      // The returned full name only signals that the file exists. This call may rewrite assPath to
      // the subfolder that holds the DLL.
      string version = GetAssemblyInfoFromPath(name, ref assPath, true);
      if (version == null) return null;
      MySelf = true;
      try
      {
        return Assembly.LoadFile(Path.GetFullPath(assPath + "\\" + name + ".dll"));
      }
      catch (Exception ex)
      {
        throw ex;
      }
      finally
      {
        // The flag is cleared even when LoadFile throws, so later resolutions are not blocked.
        MySelf = false;
      }
    }

    /// <summary>
    /// Matching is a case-insensitive substring test, and the first module whose assemblyId occurs
    /// in the name wins. Every .dll or .ocx in the module folder is then offered for registration,
    /// including files already present. True is returned once a module matches, whatever the
    /// download produced.
    /// </summary>
    public static bool TryGet(string name)
    {
      string minus = name.ToLower();
      foreach (Modules.IModule m in Modules.ModuleCollection.AllModules())
      {
        if (minus.IndexOf(m.assemblyId.ToLower()) != -1)
        {
          GetVersionPartToFolder download = new GetVersionPartToFolder();
          string newfolder = GetPath();
          newfolder = newfolder + "\\" + m.Name;

          if (!Directory.Exists(newfolder))
            Directory.CreateDirectory(newfolder);

          download.Get(newfolder, null, m);

          foreach (string file in Directory.GetFiles(newfolder))
          {
            TryToRegisterFile(file);
          }

          return true;
        }
      }
      return false;
    }

    public static string GetPath()
    {
      string path = Assembly.GetExecutingAssembly().Location;
      return Path.GetDirectoryName(path);
    }

    /// <summary>
    /// An existing folder named after the module counts as installed without downloading. Otherwise
    /// the module's assemblyId goes through TryGet's substring matching against all modules.
    /// </summary>
    public static bool InstallModule(Ixnetra.News.Modules.IModule mod)
    {
      return Directory.Exists(GetPath() + "\\" + mod.Name) || TryGet(mod.assemblyId);
    }

    private string GetAssemblyInfoFromPath(string assName, ref string assPath, bool IncludeSubfolders)
    {
      // The base folder is tried first. Only one subfolder level is searched, and the first hit in
      // GetDirectories order is taken.
      if (!File.Exists(assPath + "\\" + assName + ".dll"))
      {
        foreach (string dir in Directory.GetDirectories(assPath))
        {
          if (File.Exists(dir + "\\" + assName + ".dll"))
          {
            assPath = dir;
            break;
          }
        }
      }
      if (File.Exists(assPath + "\\" + assName + ".dll"))
      {
        AssemblyName an = AssemblyName.GetAssemblyName(assPath + "\\" + assName + ".dll");
        return an.FullName;
      }
      else
        return null;
    }

    static private bool TryToRegisterFile(string cad)
    {
      string tmp = cad.ToLower();
      // Only .dll and .ocx files, in any letter case, are considered for COM registration.
      if (!tmp.EndsWith(".dll") && !tmp.EndsWith(".ocx")) return false;

      IntPtr handle;
      try
      {
        handle = LoadLibrary(cad);
      }
      catch
      {
        return false;
      }
      // The library is loaded just to check for a DllRegisterServer export and is freed before
      // regsvr32 runs. Files without the export are skipped.
      IntPtr procddress = GetProcAddress(handle, "DllRegisterServer");
      FreeLibrary(handle);
      if (procddress == IntPtr.Zero) return false;
      Process p = new Process();
      // regsvr32 runs silently with the path quoted. The call blocks until it exits, and its exit
      // code is not examined.
      ProcessStartInfo pi = new ProcessStartInfo("regsvr32.exe", "/s \"" + cad + "\"");
      p.StartInfo = pi;
      p.Start();
      p.WaitForInputIdle();
      p.WaitForExit();
      return true;
    }
  }
}
