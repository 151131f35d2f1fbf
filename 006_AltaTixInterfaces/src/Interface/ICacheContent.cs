/*
 * Constraint for types used with ICacheAccess; each cached type carries an integer Version.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface ICacheContent
    {
        int Version { get; set; }
    }
}
