/*
 * Declares enums passed as annotation arguments: one plain assertion-condition enum and three
 * [Flags] enums whose combined members are bitwise ORs of single-bit members.
 */
using System;

namespace QuaveTix.Annotations
{
	public enum AssertionConditionType
	{
		IS_TRUE     = 0,
		IS_FALSE    = 1,
		IS_NULL     = 2,
		IS_NOT_NULL = 3
	}

	[Flags]
	public enum CollectionAccessType
	{
		None                  = 0,
		Read                  = 1,
		ModifyExistingContent = 2,
		/// <summary>
		/// This has value 6: it keeps the ModifyExistingContent bit (2) and adds bit 4, so a test
		/// for ModifyExistingContent also matches UpdatedContent.
		/// </summary>
		UpdatedContent        = ModifyExistingContent | 4
	}

	[Flags]
	public enum ImplicitUseKindFlags
	{
		/// <summary>
		/// This is 1|2|4 = 7, so InstantiatedNoFixedConstructorSignature (8) is not included.
		/// </summary>
		Default                                   = Access | Assign | InstantiatedWithFixedConstructorSignature,
		Access                                    = 1,
		Assign                                    = 2,
		InstantiatedWithFixedConstructorSignature = 4,
		InstantiatedNoFixedConstructorSignature   = 8
	}

	[Flags]
	public enum ImplicitUseTargetFlags
	{
		Default     = Itself,
		Itself      = 1,
		Members     = 2,
		WithMembers = Itself | Members
	}
}
