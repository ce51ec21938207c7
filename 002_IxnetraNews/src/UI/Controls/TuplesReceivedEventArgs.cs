/*
 * Holds a SortedList of tuples and an array of sorted positions for event handlers. Both stay null
 * unless the two-argument constructor sets them.
 */
using System.Collections;

namespace Ixnetra.News.UI.Controls
{
	public class TuplesReceivedEventArgs
	{
		public SortedList Tuples = null;
		public int[] SortedPositions = null;

		public TuplesReceivedEventArgs()
		{
		}

		public TuplesReceivedEventArgs(SortedList positions, int[] sortedPositions)
			: this()
		{
			Tuples = positions;
			SortedPositions = sortedPositions;
		}
	}
}
