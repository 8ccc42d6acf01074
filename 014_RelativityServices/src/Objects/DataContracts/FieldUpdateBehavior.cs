using System.Collections.Generic;

namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Replace is zero, so a pair that never sets its behavior replaces the whole value.
	/// </summary>
	public enum FieldUpdateBehavior
    {
		/// <summary>
		/// This is the default behavior.  If you pass a value for a field, the entire contents of the field
		/// will be replaced by the value you provide.  Valid for all field types.
		/// </summary>
		Replace = 0,

		/// <summary>
		/// When passing in an update with a field specifying FieldUpdateBehavior.Merge, the Value on that field will
		/// be added to the existing value in the Relativity Database.
		/// 
		/// Valid only for multiple choice, multiple object, FileType, TextType, and SystemType fields.
		/// 
        /// Note about merging LongText:
        /// It’s very important that you merge with the correct update behavior for your underlying field type.  Use the StructureByType method 
        /// with the Read or Query function to see which fields are Fields.IsMergeable = true.  If you merge with the incorrect update 
        /// behavior, eg. ReadStructureByType you will receive a generic exception informing you that the action failed.
        /// 
        /// Diving into what will happen for long text particulars:
        /// When the Value that you are passing to us has FieldUpdateBehavior set as Merge, then we will do one of two things.  If the current 
        /// value of the field has not been processed by our tokenization service, then we will append the value provided after the end of the current value.
        /// When we anticipate that tokenization has been run, we will leverage the tokenized indicies to insert the new value at the correct location.
		///            If you create some long text and after sending it to us it, we will hand it off to tokenization to process it - this is pretty quick.  If you 
        /// follow the InsertText method with another call to InsertText, there is a chance that tokenization will not have yet run.  In this case, we will
        /// append to the end.  If you want to avoid this, you can inject a call to Get or Query, which will have the effect of ensuring that tokenization
        /// has finished processing your text.
        /// 
		/// Merging will be much more efficient than replacing because it can avoid some large data transfers.  When LongText is flagged as Merge, you may only specify,
		/// and must specify, one field inside of LongText object: it must have FieldCategory of either Comments or FullText.  No other Fields may be present.
		/// 
		/// LongText
		/// FieldCategory = Comments or FullText
		///        Value = byte[]
		///        FieldUpdateBehavior = Merge
		///        TextStartIndex = 0
		///        ReplacedTextLength = InsertLength
		/// LongText End
		/// 
		/// This will Insert whatever is in Value at position TextStartIndex in the document.
		/// </summary>
		Merge = 1,

		/// <summary>
		/// Valid only with certain field types.
		/// 
		/// When passing in an update that has a field with the value FieldUpdateBehavior.Remove, the field value will
		/// be subtracted from the existing value in the Relativity Database.
		/// </summary>
		Remove = 2,
	}
}
