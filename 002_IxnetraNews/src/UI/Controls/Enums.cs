/*
 * Holds an empty class whose only constructor does nothing.
 */
namespace Ixnetra.News.UI.Controls
{
	public class Enums
	{
		public Enums()
		{
		}
	}
}
