/*
 * Static helpers read and set a storage element's isNew flag from outside the element.
 */
using System.Data.Common;

namespace Ixnetra.News.Server.Persistance
{
	public class BaseManager
	{


		public static void setNew(BaseStorageElement e, bool Value)
		{
			e.isNew =  Value;
		}
		public static bool getNew(BaseStorageElement e)
		{
			return e.isNew;
		}
	}
}
