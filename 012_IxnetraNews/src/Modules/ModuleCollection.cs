/*
 * Lists the available IModule implementations, a PDF filter and an Excel filter, each with a fixed
 * assembly id and display name.
 */
using System;

namespace Ixnetra.News.Modules
{
    /// <summary>
    /// Summary description for ModuleCollection.
    /// </summary>
    public class ModuleCollection
    {
        public static IModule[] AllModules()
        {
            // Builds a new array of new instances on each call, so a caller may change it without
            // affecting later calls.
            return new IModule[] { new wPDF(), new Excel() };
        }
    }

    [Serializable()]
    public class wPDF: IModule
    {
        /// <summary>
        /// The id "wpdf" is a plain property of this class, outside the IModule members region.
        /// </summary>
        public string assemblyId {
            get {return "wpdf";} 
        }

        #region IModule Members

        public string Name
        {
            get
            {
                return "PDF Filter";
            }
        }

        #endregion

    }

    [Serializable()]
    public class Excel: IModule
    {
        public string assemblyId {
            get {return "xls";} 
        }

        #region IModule Members

        public string Name
        {
            get
            {
                return "Excel Filter";
            }
        }

        #endregion
    }
}
