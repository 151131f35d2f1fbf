/*
 * Gives the current user's company, id and name, plus an OnUserChanged event that subscribers can
 * listen to.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface IAuthenticatedUser
    {
        public int CompanyId { get; set; }
        public int UserId { get; set; }
        public string UserName { get; set; }

        event EventHandler OnUserChanged;
    }
}
