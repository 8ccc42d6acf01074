namespace Relativity.Services.Interfaces.InstanceSetting.Model
{
	/// <summary>
	/// Enum representing possible values for <see cref="InstanceSettingRequest.ValueType" />
	/// </summary>
	public enum InstanceSettingValueTypeEnum
	{
		/// <summary>
		/// The instance setting's value is text (unicode)
		/// </summary>
		Text = 1,

		/// <summary>
		/// The instance setting's value is a 32-bit integer.
		/// </summary>
		Integer32 = 2,

		/// <summary>
		/// The instance setting's value is a 64-bit integer.
		/// </summary>
		Integer64 = 3,

		/// <summary>
		/// The instance setting's value is a nonnegative 32-bit integer.
		/// </summary>
		NonNegativeInteger32 = 4,

		/// <summary>
		/// The instance setting's value is a nonnegative 64-bit integer.
		/// </summary>
		NonNegativeInteger64 = 5,

		/// <summary>
		/// The instance setting's value is a positive 32-bit integer.
		/// </summary>
		PositiveInteger32 = 6,

		/// <summary>
		/// The instance setting's value is a positive 64-bit integer.
		/// </summary>
		PositiveInteger64 = 7,

		/// <summary>
		/// The instance setting's value is either true or false.
		/// </summary>
		TrueFalse = 8
	}
}
