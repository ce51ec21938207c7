using System;

namespace Fenlefen.News.Client
{
	/// <summary>
	/// Summary description for FusionHelper.
	/// </summary>
	internal class FusionHelper:MarshalByRefObject
	{
		internal string FullAssemblyName(string assemblyfile){ 
			return System.Reflection.Assembly.LoadFrom(assemblyfile).FullName ; 
		}
	}
}
