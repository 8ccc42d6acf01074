namespace Relativity.Transfer.AzureFiles.Resources
{
	using System.CodeDom.Compiler;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;
	using System.Globalization;
	using System.Resources;

	/// <summary>
	/// A strongly-typed resource class for looking up localized strings.
	/// </summary>
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
	[DebuggerNonUserCode]
	internal class AzureFilesStrings
	{
		private static ResourceManager resourceMan;

		private static CultureInfo resourceCulture;

		[SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
		internal AzureFilesStrings()
		{
		}

		/// <summary>
		/// Gets the cached ResourceManager instance used by this class.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (resourceMan == null)
				{
					resourceMan = new ResourceManager("Relativity.Transfer.AzureFiles.Resources.AzureFilesStrings", typeof(AzureFilesStrings).Assembly);
				}

				return resourceMan;
			}
		}

		/// <summary>
		/// Gets or sets the current thread's CurrentUICulture property for all resource lookups using this class.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}

			set
			{
				resourceCulture = value;
			}
		}

		internal static string AzureFileShareNameNotProvidedErrorMessage
		{
			get
			{
				return ResourceManager.GetString("AzureFileShareNameNotProvidedErrorMessage", resourceCulture);
			}
		}

		internal static string AzureFilesTargetPathDirectoryConversionExceptionMessage
		{
			get
			{
				return ResourceManager.GetString("AzureFilesTargetPathDirectoryConversionExceptionMessage", resourceCulture);
			}
		}

		internal static string AzureFilesUncPathResolverFileShareNullExceptionMessage
		{
			get
			{
				return ResourceManager.GetString("AzureFilesUncPathResolverFileShareNullExceptionMessage", resourceCulture);
			}
		}

		internal static string AzureFilesUncPathResolverFolderCountExceptionMessage
		{
			get
			{
				return ResourceManager.GetString("AzureFilesUncPathResolverFolderCountExceptionMessage", resourceCulture);
			}
		}

		internal static string AzureFilesUncPathResolverFolderNameMatchExceptionMessage
		{
			get
			{
				return ResourceManager.GetString("AzureFilesUncPathResolverFolderNameMatchExceptionMessage", resourceCulture);
			}
		}

		internal static string AzureStorageAccountInfoNotProvidedErrorMessage
		{
			get
			{
				return ResourceManager.GetString("AzureStorageAccountInfoNotProvidedErrorMessage", resourceCulture);
			}
		}

		internal static string InvalidStorageAccountErrorMessage
		{
			get
			{
				return ResourceManager.GetString("InvalidStorageAccountErrorMessage", resourceCulture);
			}
		}
	}
}
