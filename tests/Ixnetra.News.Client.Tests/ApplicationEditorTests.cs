using System;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using Ixnetra.Remoter.Interception;
using Xunit;

namespace Ixnetra.News.Client.Tests
{
	public class ApplicationEditorTests
	{
		/// <summary>
		/// The start NewsControl.StartNews makes after the download: the editor is created by name,
		/// its Tag is the service address and ApplicationEditorInitialize runs. With no service there
		/// the first call to it (the user's startup settings) fails and the error reaches the caller;
		/// the address is set all the same, and a later initialization does not try again.
		/// </summary>
		[Fact]
		public void Start_without_a_service_points_the_calls_at_the_address_and_fails_once()
		{
			Assembly client = typeof(Ixnetra.News.Editor.ApplicationEditor).Assembly;
			Control app = (Control)client.CreateInstance("Ixnetra.News.Editor.ApplicationEditor", true);
			app.Tag = "http://127.0.0.1:1/NewsService";
			MethodInfo initialize = app.GetType().GetMethod("ApplicationEditorInitialize");

			TargetInvocationException e = Assert.Throws<TargetInvocationException>(() => initialize.Invoke(app, null));

			Assert.IsType<WebException>(e.InnerException);
			Assert.Equal("http://127.0.0.1:1/NewsService", AppSettings.GetHttpServer());
			initialize.Invoke(app, null);
			app.Dispose();
		}
	}
}
