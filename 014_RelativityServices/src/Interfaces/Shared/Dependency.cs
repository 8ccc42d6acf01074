/*
 * Describes a dependency with a securable object type, count and connection, a plain action text,
 * and a hierarchy level.
 */
namespace Relativity.Services.Interfaces.Shared
{
    public class Dependency
    {
        public Dependency()
        {
            this.ObjectType = new Securable<string>();
            // Count starts as a securable holding null rather than zero.
            this.Count = new Securable<int?>(default(int?));
            this.Connection = new Securable<string>();
        }

        public Securable<string> ObjectType { get; set; }

        public string Action { get; set; }

        public Securable<int?> Count { get; set; }

        public Securable<string> Connection { get; set; }

        public int HierarchicLevel { get; set; }
    }
}
