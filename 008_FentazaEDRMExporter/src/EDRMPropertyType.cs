namespace Fentaza.EDRMExporter
{
    /// <summary>
    /// A field's data type; its name is written as the DataType of the field in the XML load file.
    /// </summary>
    public enum EDRMPropertyType
    {
        /// <summary>A property given no type, or one name used with conflicting types.</summary>
        Text,
        stString,
        stDateTime
    }
}
