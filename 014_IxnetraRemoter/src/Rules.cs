/*
 * Calls a remote method by its dotted name without creating a proxied object, going straight to
 * ClientProxy.stCallAction.
 */
namespace Ixnetra.Remoter
{
	using System;
	using System.Reflection;

	using Ixnetra.Remoter.Interception;

	public class Rules
	{
		public static object Call ( string classAndMethod , params object[] Params )
		{
			// Split at the last dot: "A.B.Save" gives type A.B and method Save.
			int nSepa = classAndMethod.LastIndexOf(".");
			Callee c			= new Callee();
			c.typeName			= classAndMethod.Substring(0,nSepa);
			c.methodName		= classAndMethod.Substring(nSepa+1);
			c.arguments			= Params;
			c.flags				= BindingFlags.InvokeMethod;
			return ClientProxy.stCallAction ( c );
		}
	}
}
