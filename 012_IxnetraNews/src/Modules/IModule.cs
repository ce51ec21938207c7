/*
 * A module exposes two read-only strings: an identifier and a name.
 */
namespace Ixnetra.News.Modules
{
	public interface IModule
	{

		string assemblyId
		{
			get;
		}

		string Name
		{
			get;
		}
	}
}
