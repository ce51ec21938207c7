/*
 * Checks through the shared Service that Deployment.GetVersion answers the Deployment assembly's
 * major and minor numbers, and that each licence call either throws with its error text or returns
 * an empty result.
 */
using System;
using Xunit;

namespace Ixnetra.News.Server.Tests
{
	/// <summary>The service version, and the licence calls, which the licence stand-in refuses.</summary>
	[Collection("Server")]
	public class DeploymentTests
	{
		readonly Service service;

		public DeploymentTests(Service service)
		{
			this.service = service;
		}

		[Fact]
		public void GetVersion()
		{
			Version v = typeof(Deployment).Assembly.GetName().Version;
			Assert.Equal(v.Major + "." + v.Minor, service.Go("Deployment.GetVersion"));
		}

		[Fact]
		public void LicenceCallsRefuse()
		{
			Assert.Equal("ERR_LICENSE_EXPIRED", Assert.Throws<Exception>(() => service.Go("Deployment.GetClientVersion")).Message);
			Assert.Contains("invalid key", Assert.Throws<Exception>(() => service.Go("SystemOptions.ActivateServer", "ANY-KEY")).Message.ToLower());
			Assert.Throws<Exception>(() => service.Go("SystemOptions.GetActivationNumber", "ANY-SERIAL"));
			Assert.Equal(0, service.Go("SystemOptions.GetRegisteredConnections"));
			Assert.Equal("", service.Go("SystemOptions.GetExpirationDate"));
		}
	}
}
