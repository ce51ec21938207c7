/*
 * Holds the editor's permissions, user name and measurement units; assigning Units also passes the
 * new value to the owning ApplicationEditor through SetUnits.
 */
using Ixnetra.News.Entities;
using Ixnetra.Remoter.Client;
using Ixnetra.News.Client;
using Ixnetra.UI.Controls;
using Ixnetra.News.Editor;


namespace Ixnetra.News.Editor
{
	public class UserSettings
	{
		
		private ApplicationEditor _app;
		public Permissions Permissions;
		public string Username = "";
		
		internal UserSettings(ApplicationEditor app)
		{
			_app = app;
		}

		Units _units;
		public Units Units { get { return _units; } set { _units = value; _app.SetUnits(_units); } }
		
	}
}
