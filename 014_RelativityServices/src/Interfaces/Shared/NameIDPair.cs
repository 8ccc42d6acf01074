/*
 * Pairs a name with an integer ID.
 */
namespace Relativity.Services.Interfaces.Shared
{
    public class NameIDPair
    {
        public string Name
        {
            get;
            set;
        }

        public int ID
        {
            get;
            set;
        }
    }
}
