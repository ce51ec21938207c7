/*
 * Editor enumerations: a two-way selection mode and word kinds whose power-of-two values can be
 * combined bitwise.
 */
namespace Ixnetra.News.Editor
{
	public enum CalcSelectionMode
	{
		SelectMember,
		PickMember
	}

	public enum WordType
	{
		None							= 0,
		Member							= 1,
		Function						= 2,
		Parameter						= 4,
		Operator						= 8,
		Number							= 16,
		ReservedToken_OpenParenthesis	= 32,
		ReservedToken_CloseParenthesis	= 64,
		ReservedToken_Comma				= 128,
		EndOfLine						= 256,
		BeginningOfLine					= 512
	}
}
