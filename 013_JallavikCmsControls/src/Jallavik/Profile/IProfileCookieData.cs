/*
 * Exposes read-write cookie data typed to ProfileData or a subclass of it.
 */
namespace Jallavik.Profile
{
    public interface IProfileCookieData<T> where T:ProfileData
    {
        T CookieData { get; set; }
    }
}
