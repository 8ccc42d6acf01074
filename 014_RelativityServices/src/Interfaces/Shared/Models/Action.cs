namespace Relativity.Services.Interfaces.Shared.Models
{
    /// <summary>
    /// An operation offered on a returned object or page (the next page, a retry); nothing in the
    /// tree reads a member of one, so it holds none.
    /// </summary>
    public class Action
    {
    }
}
