namespace Fentaza.Relativity.Client.Models
{
    /// <summary>
    /// One entry of the mapping file: a load file column, the workspace field it fills, whether it
    /// identifies the document, and the field's artifact id (used as the Overlay identity field).
    /// </summary>
    class Field
    {
        public string loadfileColumn { get; set; }
        public string workspaceColumn { get; set; }
        public bool identifier { get; set; }
        public int fieldId { get; set; }
    }
}
