/*
 * Declares what a control must offer for calculated members. It finds a member by name, optionally
 * within one dimension, and reports the matching dimension. It also adds, deletes and updates
 * calculated members built from a Function, and holds the selected member.
 */
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;

namespace Ixnetra.UI.Controls
{
	public interface ICalculatedMemberCapable
	{
		Member SearchForMember(string MemberName, out DimensionSelection MatchDimension);
		Member SearchForMember(string MemberName, out DimensionSelection MatchDimension, DimensionSelection DimensionToSearch);
		Member AddCalculatedMember(DimensionSelection dimensionInWhichToAdd, Function fn, string Name, string suggestedMemberId);
		void DeleteCalculatedMember(DimensionSelection dimensionInWhichToDelete, Member calculatedMember);
		/// <summary>
		/// The two update overloads identify the member either by object or by its current name.
		/// </summary>
		void UpdateCalculatedMember(DimensionSelection dimensionInWhichToUpdate, Function fn, Member m, string NewName);
		void UpdateCalculatedMember(DimensionSelection dimensionInWhichToUpdate, Function fn, string Name, string NewName);
		Member SelectedMember { get; set; }
	}
}
