/*
 * Tests the remote call path against a CallServer fixture that every test in the class shares. The
 * constructor points the client at that server. Each test calls Rules.Call with a method name and
 * its arguments, then checks the answer and what the server recorded about the request.
 */
using System;
using Ixnetra.Remoter.Interception;
using Xunit;

namespace Ixnetra.Remoter.Tests
{
	public class RemoterTests : IClassFixture<CallServer>
	{
		readonly CallServer server;

		public RemoterTests(CallServer server)
		{
			this.server = server;
			AppSettings.SetHttpServer(server.HttpServer);
		}

		[Theory]
		[InlineData(10, false)]
		[InlineData(20000, true)]
		public void Call_packs_arguments_and_unpacks_the_answer(int length, bool compressed)
		{
			// The text ends in 'y' so that a wrong join of the threefold answer shows up as a
			// mismatch.
			string text = new string('x', length - 1) + "y";

			object answer = Rules.Call("Echo.Repeat", text, 3);

			Assert.Equal(text + text + text, answer);
			Assert.Equal("\"http://tempuri.org/Go\"", server.SoapAction);
			// The server's expanded size stays -1 for an uncompressed request, so only the
			// 20000-character case expects packing on the way in and on the way back.
			Assert.Equal(compressed, server.ExpandedSizeReceived != -1);
			Assert.Equal(compressed, server.AnswerCompressed);
		}

		[Fact]
		public void Server_exception_is_rethrown_on_the_client()
		{
			InvalidOperationException ex = Assert.Throws<InvalidOperationException>(() => Rules.Call("Echo.Fail", 7));
			Assert.Equal("no report 7", ex.Message);
		}

		[Fact]
		public void Calls_keep_the_user_cookie_the_server_gave()
		{
			Rules.Call("Echo.Repeat", "a", 1);
			string given = server.UserGiven;
			Rules.Call("Echo.Repeat", "a", 1);
			Assert.Equal(given, server.UserReceived);
		}
	}
}
