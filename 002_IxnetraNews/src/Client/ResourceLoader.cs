/*
 * Declares an internal class whose only member is an empty parameterless constructor.
 */
using System.Windows.Forms;

namespace Ixnetra.News.Client 
{
	internal class ResourceLoader
	{
		public ResourceLoader()
		{
		}
	}
}
