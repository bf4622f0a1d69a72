/*
 * Declares an empty internal class with no members or behaviour.
 */
namespace Jallavik.ASM.BrameRia
{
	class DocumentItem
	{
	}
}
