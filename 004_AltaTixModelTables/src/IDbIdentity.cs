namespace AltaTix.Model.Tables
{
    /// <summary>
    /// Entity with an integer key; HsContext finds and updates entities through it.
    /// </summary>
    public interface IDbIdentity
    {
        int ID { get; set; }
    }
}
