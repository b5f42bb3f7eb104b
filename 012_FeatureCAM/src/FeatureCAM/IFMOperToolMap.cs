/*
 * Describes one link between an operation and its tool as a COM interface. The feature name and
 * unique operation name are read-only. Three integer offset register numbers can be both read and
 * written.
 */
using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FeatureCAM
{
	[Guid("81FE8E23-DA29-496C-A8B9-46117DB17493")]
	[TypeIdentifier()]
	[ComImport()]
	[DefaultMember("FeatureName")]
	public interface IFMOperToolMap
	{
		/// <summary>
		/// DispId 0 is the default member, matching DefaultMember, so late-bound callers that read
		/// the object's value get the feature name.
		/// </summary>
		[DispId(0)]
		string FeatureName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// Each DispId fixes which COM member a property reaches, so these numbers must stay
		/// exactly as they are.
		/// </summary>
		[DispId(2)]
		int DiameterOffsetRegister
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(2)]
			[param: In()]
			set;
		}

		[DispId(3)]
		int LengthOffsetRegister
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(3)]
			[param: In()]
			set;
		}

		[DispId(4)]
		int Length2ndOffsetRegister
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(4)]
			[param: In()]
			set;
		}

		[DispId(5)]
		string UniqueOperationName
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(5)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}
	}
}
