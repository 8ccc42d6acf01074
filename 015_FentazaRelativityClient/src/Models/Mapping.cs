using System.Collections.Generic;

namespace Fentaza.Relativity.Client.Models
{
    /// <summary>
    /// The mapping file: which load file column goes to which workspace field.
    /// </summary>
    class Mapping
    {
        public List<Field> FieldList { get; set; }
    }
}
