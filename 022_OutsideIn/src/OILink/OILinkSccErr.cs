namespace OILink
{
    /// <summary>
    /// An error code of the document-filter SDK with its description.
    /// </summary>
    public class OILinkSccErr
    {
        private readonly int _id;
        private readonly string _description;

        public OILinkSccErr(int id, string description)
        {
            _id = id;
            _description = description;
        }

        public int getId()
        {
            return _id;
        }

        public string getDescription()
        {
            return _description;
        }
    }
}
