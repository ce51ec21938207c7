namespace Ixnetra.Remoter
{
	using System.EnterpriseServices;
	using System;
	using Ixnetra.Remoter.Interception;
	
	
	[ClientAttribute]
	public class RemoterComponent : System.ContextBoundObject
	{
		public RemoterComponent()
		{
		}
	}

	/// <summary>
	/// When inheriting from this class you inherit the EnterpriseServices attributes and
	/// also the Remoting behaviour.
	/// This will allow you to CREATE a OBJECT WHICH WILL BE EXECUTED ON THE SERVER
	/// </summary>
	[ClientAttribute]
	public class RemoterComponentServicedComponent : ServicedComponent
	{
		public RemoterComponentServicedComponent()
		{
		}
	}
}
