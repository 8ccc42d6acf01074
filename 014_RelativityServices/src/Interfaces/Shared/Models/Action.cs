namespace Relativity.Services.Interfaces.Shared.Models
{
    /// <summary>
    /// An operation offered on a returned object or page (the next page, a retry): its name and
    /// the HTTP verb and address that carry it out.
    /// </summary>
    public class Action
    {
        public string Name { get; set; }

        public string Verb { get; set; }

        public string Href { get; set; }
    }
}
