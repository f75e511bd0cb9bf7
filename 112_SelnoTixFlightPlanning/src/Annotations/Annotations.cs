using System;

namespace SelnoTix.FlightPlanning.Annotations
{
    /// <summary>
    /// Flags values are powers of two so they can be combined; Default is Access | Assign |
    /// InstantiatedWithFixedConstructorSignature, which equals 7.
    /// </summary>
    [Flags]
    public enum ImplicitUseKindFlags
    {
		// ReSharper disable MemberHidesStaticFromOuterClass
        Default = Access | Assign | InstantiatedWithFixedConstructorSignature,
        /// <summary> Only entity marked with attribute considered used. </summary>
        Access = 1,
        /// <summary>Indicates implicit assignement to a member.</summary>
        Assign = 2,
		/// <summary>
		/// Indicates implicit instantiation of a type with fixed constructor signature:<br/>
		/// That is, any implicitly instantiated type with a parameterless constructor considered used.
		/// </summary>
        InstantiatedWithFixedConstructorSignature = 4,
		/// <summary>Indicates implicit instantiation of a type.</summary>
        InstantiatedNoFixedConstructorSignature = 8,
    }
    // ReSharper restore MemberHidesStaticFromOuterClass

	[Flags]
	public enum ImplicitUseTargetFlags
	{
		// ReSharper disable MemberHidesStaticFromOuterClass
		Default = Itself,
        /// <summary>
        /// Itself and Members are separate bits so that WithMembers can combine them to 3.
        /// </summary>
        Itself = 1,
		/// <summary>Members of entity marked with attribute are considered used.</summary>
        Members = 2,
		/// <summary> Entity marked with attribute and all its members considered used. </summary>
        WithMembers = Itself | Members,
    }

    // ReSharper restore MemberHidesStaticFromOuterClass
}
