/*
 * Numbers the thirteen field kinds that IFieldManager has create and update routes for.
 */
namespace Relativity.Services.Interfaces.Field.Models
{
	public enum FieldType
    {
        /// <summary>
        /// No member is 0, so default(FieldType) names none of them.
        /// </summary>
        User = 1,
        FixedLength = 2,
        LongText = 3,
        YesNo = 4,
        Date = 5,
        File = 6,
        WholeNumber = 7,
        Decimal = 8,
        Currency = 9,
        SingleChoice = 10,
        MultipleChoice = 11,
        SingleObject = 12,
        MultipleObject = 13,
	}	

}
