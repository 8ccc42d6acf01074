/*
 * A document's name/value field with its type, plus the per-tag definition EDRMRoot keeps when
 * registering XML field names.
 */
namespace Fentaza.EDRMExporter
{
    public class EDRMProperty
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public EDRMPropertyType EDRMFieldType { get; set; }
    }

    public class EDRMPropertyDefinition
    {
        public string Name { get; set; }
        public EDRMPropertyType DateType { get; set; }
    }
}
