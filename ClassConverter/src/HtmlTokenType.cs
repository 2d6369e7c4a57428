/*
 * Enumerates token kinds, from OpeningTagStart at zero through EOF, for markup scanning.
 */
namespace ClassConverter
{
	enum HtmlTokenType
	{
		OpeningTagStart = 0,
		ClosingTagStart,
		TagEnd,
		EmptyTagEnd,
		EqualSign,
		Name,
		Atom,
		Text,
		Comment,
		EOF
	}
}
