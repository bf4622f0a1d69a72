/*
 * Defines an internal class with no members and no test cases.
 */
namespace Jallavik.ASM.EkDavProtocol.Tests
{
    internal class EkDavDeleteFixture
    {
    }
}
