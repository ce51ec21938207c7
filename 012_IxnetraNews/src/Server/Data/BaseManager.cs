/*
 * Lets derived managers set and read the assembly-internal isNew flag on stored elements.
 */
using System.Data.Common;

namespace Ixnetra.News.Server.Data {
	/// <summary>
	/// Summary description for BaseManager.
	/// </summary>
	public class BaseManager {
		protected void setNew(Ixnetra.News.Entities.BaseStorageElement e ) { e.isNew = true; }
		protected bool getNew(Ixnetra.News.Entities.BaseStorageElement e ) { return e.isNew; }
	}
}
