/*
 * Helps the runtime find assemblies that fail normal binding and registers types with the
 * serializer; Application_Start hooks up both.
 */
using System;
using System.Reflection;
	using Ixnetra.News.Serializing;

namespace Ixnetra.News.RemoteServer
{
	public class AssemblySolver
	{
		internal static Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
		{
			// Only full display names count: from "Ixnetra.News.Entities, Culture=neutral" the
			// part before the first comma is matched, case-sensitively, and loaded by that simple
			// name, while any other name yields null.
			if (args.Name.IndexOf(",")!=-1)
			{
				string sAssembly=args.Name.Substring(0,args.Name.IndexOf(","));
				if (sAssembly.IndexOf("norlevex")!=-1 || sAssembly.IndexOf("Ixnetra")!=-1 )
				{
					sAssembly=sAssembly.TrimStart();
					Assembly Answer=AppDomain.CurrentDomain.Load(sAssembly);
					return Answer;
				}
			}
			return null;
		}
		
		internal static void RegisterTypes()
		{
			// Each type is added only if absent, so calling this again adds no duplicates.
			if (!Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Entities.OlapServer))) Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Entities.OlapServer));
			if (!Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Entities.OlapCube))) Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Entities.OlapCube));
			if (!Serializator.ManagedTypes.Contains(typeof(Ixnetra.News.Olap.Helper.DimensionSelection))) Serializator.ManagedTypes.Add(typeof(Ixnetra.News.Olap.Helper.DimensionSelection));
		}
	}

	
}
