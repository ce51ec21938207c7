/*
 * Intercepts calls on classes marked with ClientAttribute and runs them on a web service instead.
 * ClientAttribute wraps each new instance in a ClientProxy, whose Invoke packs the method name and
 * arguments into a Callee. stCallAction serializes the arguments, deflates them above 10 KB and
 * sends them through the wanda Call service, then turns the reply into a return value or a thrown
 * exception. Failed requests loop through retries, credential prompts and alternative proxy
 * configurations. That loop shares static state: both credential sets, the NTLM flag, the prompt
 * counter and the allDone event.
 */
namespace Ixnetra.Remoter.Interception
{
	using System;
	using System.Net;
	using System.IO;
	using System.Xml.Serialization;
	using System.Xml.Schema;
	using Ixnetra.News.Serializing;
	using System.Security.Principal;
	using System.Threading;
	using System.Runtime.Remoting.Activation;
	using System.Runtime.Remoting.Messaging;
	using System.Runtime.Remoting.Proxies;
	using System.Runtime.Remoting.Services;
	using System.Runtime.Serialization.Formatters.Binary;
	using System.Reflection;
	using System.ComponentModel;
	using System.Windows.Forms;

	/// <summary>
	/// Makes construction of a marked class return the transparent proxy of a ClientProxy around
	/// the real instance, so method calls arrive at Invoke.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class)]
	public class ClientAttribute : ProxyAttribute
	{
		public override MarshalByRefObject CreateInstance (Type serverType)
		{
			MarshalByRefObject server = base.CreateInstance (serverType);

			ClientProxy proxy = new ClientProxy (serverType, server);
			return (MarshalByRefObject) proxy.GetTransparentProxy();
		}
	}


	public class ClientProxy : RealProxy
	{
		/// <summary>
		/// Set by RespCallback when an asynchronous Go completes; stCallAction waits on it, and it
		/// is shared by all calls.
		/// </summary>
		public static ManualResetEvent allDone = new ManualResetEvent(false);
		
		/// <summary>
		/// Default credential sets, told apart by prefix; SetCredentials replaces the one whose
		/// prefix matches and ignores any other prefix.
		/// </summary>
		public static WebCredentials ServerCredentials = new WebCredentials("WWW");
		public static WebCredentials ProxyCredentials = new WebCredentials("PROXY");

		public static void SetCredentials ( WebCredentials Credentials )
		{
			if ( Credentials.prefix == "WWW" )
				ServerCredentials = Credentials;
			else if ( Credentials.prefix == "PROXY" )
				ProxyCredentials = Credentials;
		}
		
		/// <summary>
		/// When true, stCallAction leaves the service object's proxy settings untouched.
		/// </summary>
		public static bool IsRunningFromAdmin = false;

		private Type _targetType;
		private object _targetObject;

		public ClientProxy(Type type, MarshalByRefObject targetObj) : base (type)
		{
			_targetType = type;
			_targetObject = targetObj;
		}

		private static void ReadDone (int receited , int total)
		{
		}

		private static void RespCallback(IAsyncResult ar) 
		{
			// Set the event, it is time to continue with the main thread of execution.
			if (ar.IsCompleted)
				allDone.Set();
		}

		public object CallAction(Callee callee)
		{
			return stCallAction(callee);
		}
		
		/// <summary>
		/// Cleared at the start of each stCallAction and set by the first IsSpecialProxyException
		/// check that reaches it, so that check returns false and later ones return true.
		/// </summary>
		private static bool _triedNTLMForProxy = false;
		
		/// <summary>
		/// Counts prompts confirmed with OK, across calls; once it reaches MAX_RETRIES,
		/// AskForCredentials resets it and declines once.
		/// </summary>
		private static int CredentialsAskCount = 0;
		private const int MAX_RETRIES = 3;
		/// <summary>
		/// Sends callee.typeName plus "." plus methodName with the serialized arguments, then
		/// deserializes the reply with the same Serializator. The variable compressed is -1 for a
		/// plain request, or the length before deflating; after the call it holds the value
		/// returned for the reply.
		/// </summary>
		public static object stCallAction(Callee callee)
		{

			string typeName	= (string) callee.typeName ;
			Serializator ser	= new Serializator();
			MemoryStream ms		= new MemoryStream();
			ser.Serialize(ms , (object) callee.arguments );

			byte[] inBuffer		= ms.ToArray();
			int uncompressedSize= inBuffer.Length;
			ms.Close();

			// Threshold in KB, also sent to the service. A 12,000-byte request exceeds 10 × 1024 =
			// 10,240 bytes and is deflated; a request of exactly 10,240 bytes is sent as is.
			int MaxUncompressedSize = 10;

			int compressed		= -1;
			if ( uncompressedSize > (MaxUncompressedSize*1024 ))
			{
				MemoryStream compressedStream	= new MemoryStream();
				{
					ICSharpCode.SharpZipLib.Zip.Compression.Streams.DeflaterOutputStream deflater = new ICSharpCode.SharpZipLib.Zip.Compression.Streams.DeflaterOutputStream(compressedStream);
					deflater.Write(inBuffer , 0 , inBuffer.Length );
					deflater.Flush();
					deflater.Close();
				}
				inBuffer= compressedStream.ToArray();
				compressedStream.Close();
				// Replacing -1 with the original length marks the request as deflated when it is
				// passed on.
				compressed = uncompressedSize;
			}

			byte[] outBuffer;
			// The progress callback is read once; the finally calls it with (-1,-1) after every
			// attempt, whether it succeeded or failed.
			BytesReceived br = ActiveNotification.Get();
			Cursor c = Cursor.Current ;
			Cursor.Current = Cursors.WaitCursor;

			// NT 5 or later takes the asynchronous BeginGo/EndGo path; older systems clear the
			// progress callback and call Go synchronously.
			bool IsWin2KOrLater = false;
			if ( Environment.OSVersion.Platform == PlatformID.Win32NT &&
				Environment.OSVersion.Version.Major >= 5)
				IsWin2KOrLater = true;

			int _fMaxRetries = 0;

			Ixnetra.Remoter.Client.wanda.Call wb = null;
			// Installs the certificate policy process-wide through ServicePointManager before any
			// request.
			ServicePointManager.CertificatePolicy = new AcceptAllCertificatePolicy();

			_triedNTLMForProxy = false;
			Proxy.Reset();
			while ( true )
			{
				try
				{
					try
					{
						// A new service object on each attempt picks up credentials, cookies and
						// proxy settings changed after the previous failure.
						wb							= new Ixnetra.Remoter.Client.wanda.Call();
						wb.CookieContainer			= CookieMananger.GetContainer();
						wb.Credentials				= ServerCredentials.CreateNetworkCredentials ( wb.Url , false );
						wb.PreAuthenticate			= ServerCredentials.RequiresPreAuthenticate;
						
						if ( ! IsRunningFromAdmin )
						{
							IWebProxy oProxy = Proxy.WebProxy;
							wb.Proxy					= oProxy;
							// Proxy credentials are attached only once an authentication type has
							// been chosen and a proxy is in use; the cast expects a WebProxy.
							if ( ProxyCredentials.autenticationType != AuthenticationType.Undefined && wb.Proxy != null )
								wb.Proxy.Credentials	= ProxyCredentials.CreateNetworkCredentials (((WebProxy) wb.Proxy).Address.AbsoluteUri , true);
						}
						if ( IsWin2KOrLater )
						{
							IAsyncResult ar = wb.BeginGo ( callee.typeName + "." +  callee.methodName , inBuffer , compressed , MaxUncompressedSize , new AsyncCallback(RespCallback) , null );
							// Blocks until RespCallback sets allDone, so the caller still waits
							// for the reply.
							allDone.WaitOne();
							
							outBuffer = wb.EndGo ( ar , out compressed );
						}
						else
						{
							ActiveNotification.Clear();
							outBuffer = wb.Go(callee.typeName + "." +  callee.methodName, inBuffer , ref compressed , MaxUncompressedSize );
						}
						// Cookies are persisted only after a successful reply.
						CookieMananger.SaveContainer(wb.CookieContainer);
					}
					catch ( WebException wex )
					{
						// Closed-connection or timed-out messages are retried up to MAX_RETRIES
						// times: counts 0, 1 and 2 continue, and the fourth such failure falls
						// through with the count reset.
						if ( 
							wex.Message.ToLower().IndexOf ("the underlying connection was closed") != -1 ||
							wex.Message.ToLower().IndexOf ("the operation has timed-out") != -1
							)
							if ( _fMaxRetries < MAX_RETRIES)
							{
								_fMaxRetries++;
								continue;
							}
						_fMaxRetries = 0;
						// IsSpecialProxyException changes state, so its second evaluation can
						// return true after the first returned false. The effect is to move to the
						// next proxy configuration when the prompt declines.
						if ( AskForCredentials ( wex , wb.Url , IsSpecialProxyException(wex)) )
						{
							continue;
						} 
						else if ( IsSpecialProxyException(wex) && Proxy.CanTryMoreConfigurations )
						{
							Proxy.TryNextConfiguration();
							continue;
						}
						else
						{
							throw wex;
						}
					}
					catch ( InvalidOperationException wex )
					{
						// Invalid-operation failures get a proxy credential prompt when they look
						// proxy-related; otherwise they get up to MAX_RETRIES retries when
						// mustTryAgain reports a timeout.
						if ( IsSpecialProxyException(wex) && AskForCredentials ( null , wb.Url , true) )
						{
							continue;
						} 
						else if ( mustTryAgain( wex) && _fMaxRetries < MAX_RETRIES)
						{
							_fMaxRetries++;
							continue;
						}
						else
						{
							_fMaxRetries = 0;
							throw wex;
						}
					}

					catch ( Exception ex )
					{
						throw ex;
					}
				}
				finally
				{
					if ( br != null )
						br(-1,-1);

					Cursor.Current = c;
				}
				break;
			}
			// A null or empty reply is returned as null without deserializing.
			if ( outBuffer == null || outBuffer.Length == 0)
				return null;

			Stream returnStream;
			// Any value other than -1 in compressed means the reply is inflated before
			// deserializing.
			if ( compressed != -1 )
				returnStream	= new ICSharpCode.SharpZipLib.Zip.Compression.Streams.InflaterInputStream(new MemoryStream(outBuffer , false));
			else
				returnStream	= new MemoryStream (outBuffer , false);
			object o = ser.Deserialize (returnStream );
			returnStream.Close();

			// An exception object sent back is rethrown here, and a TargetInvocationException is
			// unwrapped so callers see its inner exception.
			if ( o is Exception )
			{
				if ( o is TargetInvocationException )
					throw ((TargetInvocationException) o).InnerException;
				else
					throw (Exception) o;
			}
			return o;
		}

		/// <summary>
		/// A WebException with no response, or with a WWW-Authenticate header, is never
		/// proxy-related. Any other case returns false on the first check in a call, setting
		/// _triedNTLMForProxy, and true on every later check.
		/// </summary>
		private static bool IsSpecialProxyException(Exception ex)
		{
			if ( ex is WebException )
				if ( ((WebException) ex).Response == null || ((WebException) ex).Response.Headers["WWW-Authenticate"] != null )
					return false;
				
			if ( _triedNTLMForProxy )
				return true;
			else
			{
				_triedNTLMForProxy = true;
				return false;
			}
		}

		/// <summary>
		/// True only when the lower-cased message reports an unexpected response content type and
		/// also contains one of the three listed timeout phrases.
		/// </summary>
		private static bool mustTryAgain( Exception ex )
		{
			string s = ex.Message.ToLower();
			if ( s.IndexOf("client found response content type of") != -1 )
				if ( s.IndexOf ("tiempo de espera") != -1 || s.IndexOf ("timeout") != -1 || s.IndexOf("time-out") != -1   )
					return true;
			return false;
		}

		private static bool AskForCredentials ( WebException exc , string Url )
		{
			return AskForCredentials ( exc , Url , false );
		}

		/// <summary>
		/// Returns true when the caller should retry. For a normal failure it chooses proxy or
		/// server credentials from the status code and reads the matching challenge header. An NTLM
		/// challenge on still-undefined credentials switches to NTLM without prompting. A Basic
		/// challenge, or a special proxy failure, opens the credentials dialog.
		/// </summary>
		private static bool AskForCredentials ( WebException exc , string Url , bool SpecialProxyException  )
		{
			if ( CredentialsAskCount >= MAX_RETRIES){
				CredentialsAskCount = 0;
				return false;
			}
			string authenticate;
			WebCredentials credential;
			if  ( ! SpecialProxyException )
			{
				if (exc.Response == null || exc.Response.Headers == null) return false;
				// The status is compared by enum name; ProxyAuthenticationRequired is HTTP 407.
				bool proxyError = ( (exc.Response is HttpWebResponse ) && ( (HttpWebResponse) exc.Response ).StatusCode.ToString() == "ProxyAuthenticationRequired");
				if ( proxyError)			
				{
					credential = ProxyCredentials;
					// Proxy credentials are keyed by the current proxy address, or by an empty
					// string when no proxy is in use.
					WebProxy actual = Proxy.WebProxy;
					if ( actual != null )
						Url = actual.Address.AbsoluteUri;
					else
						Url = "";
				}
				else
					credential = ServerCredentials;

				if ( proxyError && exc.Response.Headers["Proxy-Authenticate"] != null)
					authenticate = exc.Response.Headers["Proxy-Authenticate"].ToString().ToLower();
				else if ( exc.Response.Headers["WWW-Authenticate"] != null)
					authenticate = exc.Response.Headers["WWW-Authenticate"].ToString().ToLower();
				else
					authenticate = string.Empty;

				if ( credential.autenticationType == AuthenticationType.Undefined && authenticate.IndexOf ( "ntlm" ) != -1 )
				{
					credential.autenticationType = AuthenticationType.NTLM;
					return true;
				}
			}
			else
			{
				credential = ProxyCredentials;
				authenticate = string.Empty;
			}

			if ( authenticate.IndexOf ("basic") != -1 || SpecialProxyException)
			{
				string user = credential.username;
				string pass = credential.password;
				string prefix = credential.prefix;

				credential.autenticationType = AuthenticationType.Basic;
	
				bool remember = false;

				// Saved credentials are looked up by prefix and URL only when the object has no
				// username; a stored non-empty user also pre-ticks Remember.
				if ( user == null )
				{
					string cachedUser, cachedPassword;
					LoadUserAndPassword ( Url , out cachedUser , out cachedPassword , prefix );
					if ( cachedUser != null && cachedUser != "")
					{
						user = cachedUser;
						pass = cachedPassword;
						remember = true;
					}
				}

				Ixnetra.Remoter.Client.Handler.frmCredencials frm = new Ixnetra.Remoter.Client.Handler.frmCredencials();
				frm.txtUser.Text = user;
				frm.txtUser.SelectAll();
				frm.txtPassword.Text = pass;
				frm.chRemember.Checked = remember;
				string server = GetServerName ( Url );
				frm.lblServer.Text = server;
				if ( frm.ShowDialog() == System.Windows.Forms.DialogResult.OK )
				{
					credential.username = frm.txtUser.Text;
					credential.password = frm.txtPassword.Text;

					// Unticking Remember stores empty strings, which the lookup above treats as no
					// saved user.
					if ( frm.chRemember.Checked )
						SaveUserAndPassword ( Url , credential.username , credential.password , prefix );
					else
						SaveUserAndPassword ( Url , "" , "" , prefix );
					// Only confirmed prompts count toward MAX_RETRIES; Cancel returns false
					// without counting.
					CredentialsAskCount++;
					return true;
				}
				else
					return false;
			}
			else
				return false;
		}
		
		/// <summary>
		/// True only for a 407 response whose Proxy-Authenticate header mentions NTLM.
		/// </summary>
		private static bool CheckNTLMSupport (WebException exc )
		{
			bool proxyError = false;
			if (exc.Response == null || exc.Response.Headers == null) return false;
			if ( exc.Response is HttpWebResponse )
				proxyError = ( ( (HttpWebResponse) exc.Response ).StatusCode.ToString() == "ProxyAuthenticationRequired" );
			
			if ( !proxyError ) return false;
			string authenticate = "";
			if ( exc.Response.Headers["Proxy-Authenticate"] != null)
				authenticate = exc.Response.Headers["Proxy-Authenticate"].ToString().ToLower();
			
			if ( authenticate.IndexOf ( "ntlm" ) == -1 )
				return false;

			return true;
		}

		private static string GetServerName ( string Url )
		{
			string server = Url;
			int index = server.IndexOf("/",8);
			if ( index!= -1 )
			{
				server = server.Substring(0,index);
			}
			return server;
		}

		/// <summary>
		/// Constructor messages are answered with this proxy's transparent proxy. Any other call
		/// becomes a Callee with the target's full type name, assembly file name and arguments, and
		/// runs remotely. The reply message carries only the return value, with no out arguments.
		/// </summary>
		public override IMessage Invoke(IMessage msg)
		{
			if (msg is IConstructionCallMessage)
			{
				IConstructionCallMessage ctorCall = (IConstructionCallMessage)msg;
				MarshalByRefObject obj = (MarshalByRefObject) GetTransparentProxy ();
				return EnterpriseServicesHelper.CreateConstructionReturnMessage(ctorCall, obj);
			}
			else
			{
				object retObj;
				Callee callee	= new Callee();
				callee.fields	= null;
				callee.typeName	= _targetType.FullName;
				callee.assemblyName = FileOnly ( _targetType.Assembly.Location  );
				callee.methodName= ((IMethodMessage) msg).MethodName;
				callee.arguments	= ((IMethodCallMessage) msg).Args;
				callee.flags	= BindingFlags.InvokeMethod;
				retObj			= CallAction ( callee );

				IMessage retMsg = new ReturnMessage ( retObj , null , 0 , null , (IMethodCallMessage) msg);
				return retMsg;
			}

		}
		private static void LoadUserAndPassword ( string url , out string user , out string password  , string prefix)
		{
			CookieMananger.LoadHTTPCredential ( url , out user , out password , prefix );
		}

		private static void SaveUserAndPassword ( string url , string user , string password  , string prefix)
		{
			CookieMananger.SaveHTTPCredential ( url , user , password , prefix );
		}
			
		/// <summary>
		/// Keeps the text after the last slash or backslash, so C:\app\bin\Lib.dll gives Lib.dll;
		/// with neither present, the whole string is returned.
		/// </summary>
		private string FileOnly ( string fullFile )
		{
			int p1 = fullFile.LastIndexOf("/");
			int p2 = fullFile.LastIndexOf("\\");
			if ( p2 > p1 ) p1 = p2;
			return fullFile.Substring( p1 + 1);
		}
	}

	/// <summary>
	/// One remote call: type, method, assembly file, binding flags and arguments. The XmlArrayItem
	/// attributes name array elements Object and allow null entries when serialized to XML.
	/// </summary>
	public class Callee : System.ComponentModel.MarshalByValueComponent
	{
		public string typeName;
		public string methodName;
		public string assemblyName;
		public BindingFlags flags;
		[XmlArrayItem("Object",IsNullable = true)]
		public object[] arguments;
		[XmlArrayItem("Object",IsNullable = true)]
		public object[] fields;
	}
}
