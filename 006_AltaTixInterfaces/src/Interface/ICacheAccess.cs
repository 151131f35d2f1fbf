/*
 * Installs cache content from a URL into a file and reads typed entries by key.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface ICacheAccess<T> where T: ICacheContent
    {
        Task InstallCacheAsync(string url, string fileName);
        Task<T> ReadObjectFromCacheAsync(string key);
    }
}
