using System.Runtime.Serialization;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.Tab.Models
{
	/// <summary>
	/// Represents the API model for tab.
	/// </summary>
	[DataContract]
	public class NavigationTabResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets display order of tab.
		/// </summary>
		/// <value>
		/// Display order of tab.
		/// <value/>
		[DataMember]
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets an value indicating whether tab is default tab or not.
		/// </summary>
		/// <value>
		/// An value indicating whether tab is default tab or not.
		/// <value/>
		[DataMember]
		public bool? IsDefault { get; set; }

		/// <summary>
		/// Gets or sets an value indicating whether tab is visible or not.
		/// </summary>
		/// <value>
		/// An value indicating whether tab is visible or not.
		/// <value/>
		[DataMember]
		public bool IsVisible { get; set; }

		/// <summary>
		/// Gets or sets an value indicating whether tab is shown in side bar during mouse hover.
		/// </summary>
		/// <value>
		/// An value indicating whether tab is shown in side bar during mouse hover.
		/// <value/>
		[DataMember]
		public bool IsShownInSidebar { get; set; }

		/// <summary>
		/// Gets or sets url of tab.
		/// </summary>
		/// <value>
		/// Url of tab.
		/// <value/>
		[DataMember]
		public string Url { get; set; }

		/// <summary>
		/// Gets or sets ObjectTypeIdentifier of object type associated with tab.
		/// </summary>
		/// <value>
		/// ObjectTypeIdentifier of object type associated with tab.
		/// <value/>
		[DataMember]
		public Securable<ObjectTypeIdentifier> ObjectTypeIdentifier { get; set; }

		/// <summary>
		/// Gets or sets parent tab identifier.
		/// </summary>
		/// <value>
		/// Parent tab identifier.
		/// <value/>
		[DataMember]
		public Securable<DisplayableObjectIdentifier> Parent { get; set; }

		/// <summary>
		/// Gets or sets the tab type.
		/// </summary>
		[DataMember]
		public TabLinkTypeEnum LinkType { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="NavigationTabResponse"/> class.
		/// </summary>
		public NavigationTabResponse() : base()
		{
			// Parent starts as an empty Securable rather than null, so reading Parent.Secured or
			// Parent.Value needs no null check unless Parent is later set to null.
			Parent = new Securable<DisplayableObjectIdentifier>();
		}
	}
}
