/*
 * Paper size contract: read-only tag and kind, settable width and height.
 */
using System.Drawing.Printing;

namespace Ixnetra.News.PageLayout.PaperSize
{
	public interface IPaperSize
	{
		string Tag { get; }
		UnitX Width { get; set; }
		UnitY Height { get; set; }
		PaperKind Kind { get; }
	}
}
