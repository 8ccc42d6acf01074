/*
 * Defines the known permission types as shared static instances with fixed IDs (0 to 4 and 6 to
 * 11, with no 5) and display names, plus lookups from an ID or a name. Unrecognised IDs or names
 * produce a new instance rather than failing. Equality is decided first by ID, which GetHashCode
 * also uses, and otherwise by parsing both names.
 */
namespace Relativity.Services.Permission
{
	using System;
	using System.Diagnostics;

	[DebuggerDisplay("PermissionTypeID" + ":{" + nameof(ID) + "}")]
	public class PermissionType : IEquatable<PermissionType>
	{
		public static readonly PermissionType Unknown = new PermissionType { ID = 0, Name = "Unknown" };

		public static readonly PermissionType View = new PermissionType { ID = 1, Name = "View" };

		public static readonly PermissionType Edit = new PermissionType { ID = 2, Name = "Edit" };

		public static readonly PermissionType Delete = new PermissionType { ID = 3, Name = "Delete" };

		public static readonly PermissionType Secure = new PermissionType { ID = 4, Name = "Secure" };

		public static readonly PermissionType Add = new PermissionType { ID = 6, Name = "Add" };

		public static readonly PermissionType Other = new PermissionType { ID = 7, Name = "Other" };

		public static readonly PermissionType MassAction = new PermissionType { ID = 8, Name = "Mass Operations" };

		public static readonly PermissionType Browser = new PermissionType { ID = 9, Name = "Browsers" };

		public static readonly PermissionType AdminOperations = new PermissionType { ID = 10, Name = "Admin Operations" };

		public static readonly PermissionType Custom = new PermissionType { ID = 11, Name = "Custom" };

		/// <summary>
		/// A new instance matches Unknown's ID and Name but is a separate object.
		/// </summary>
		public PermissionType()
		{
		    this.ID = 0;
		    this.Name = "Unknown";
		}

		public int ID { get; set; }

		public string Name { get; set; }

		/// <summary>
		/// Known IDs return the shared static instance, so callers get the same object each time;
		/// any other ID, such as 5 or -1, returns a fresh instance named 'Unknown' that keeps the
		/// given ID.
		/// </summary>
		public static PermissionType GetTypeFromID(int permissionTypeID)
		{
			switch (permissionTypeID)
			{
				case 0:
					return Unknown;
				case 1:
					return View;
				case 2:
					return Edit;
				case 3:
					return Delete;
				case 4:
					return Secure;
				case 6:
					return Add;
				case 7:
					return Other;
				case 8:
					return MassAction;
				case 9:
					return Browser;
				case 10:
					return AdminOperations;
				case 11:
					return Custom;
				default:
					return new PermissionType { Name = Unknown.Name, ID = permissionTypeID };
			}
		}

		/// <summary>
		/// Matching is on the upper-cased name, so 'mass operations' returns MassAction, and the
		/// multi-word names must match with their spaces. An unknown name such as 'Admin' returns a
		/// fresh instance keeping that name with ID 0; a null name throws NullReferenceException
		/// from ToUpper.
		/// </summary>
		public static PermissionType GetTypeFromString(string permissionTypeName)
		{
			switch (permissionTypeName.ToUpper())
			{
				case "UNKNOWN":
					return Unknown;
				case "VIEW":
					return View;
				case "EDIT":
					return Edit;
				case "DELETE":
					return Delete;
				case "SECURE":
					return Secure;
				case "ADD":
					return Add;
				case "OTHER":
					return Other;
				case "MASS OPERATIONS":
					return MassAction;
				case "BROWSERS":
					return Browser;
				case "ADMIN OPERATIONS":
					return AdminOperations;
				case "CUSTOM":
					return Custom;
				default:
					return new PermissionType { Name = permissionTypeName, ID = Unknown.ID };
			}
		}

		public bool Equals(PermissionType other)
		{
			if (other == null)
			{
				return false;
			}

			if (ReferenceEquals(this, other))
			{
				return true;
			}

			// Matching IDs decide equality without comparing names, so a default instance equals
			// Unknown.
			var areEqual = this.ID == other.ID;
			if (areEqual == false)
			{
				var t1 = GetTypeFromString(this.Name);
				var t2 = GetTypeFromString(other.Name);
				areEqual = this.ID == t1.ID && other.ID == t2.ID && t1.ID == t2.ID;
			}

            return areEqual;
		}

		public override bool Equals(object obj)
		{
			if (obj == null)
			{
				return false;
			}

			if (ReferenceEquals(this, obj))
			{
				return true;
			}

			// Runtime types must match exactly, so an object of another type, subclasses included,
			// never equals this one through this overload.
			if (obj.GetType() != this.GetType())
			{
				return false;
			}

			return this.Equals((PermissionType)obj);
		}

		public override int GetHashCode()
		{
			// Uses only ID, as Equals does, so a default instance and Unknown hash alike: both are
			// ID 0.
			return this.ID;
		}
	}
}
