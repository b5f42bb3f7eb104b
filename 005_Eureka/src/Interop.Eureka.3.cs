/*
 * Declares managed wrappers for COM classes in the Eureka type library, so that managed code can
 * create the native objects and call them. Each class carries its class ID in the Guid attribute
 * and is marked ComImport, so creating one with new goes through COM activation. None of them
 * exposes a class interface of its own; calls reach the native object through the dispatch and
 * coclass interfaces each class lists. The extern InternalCall methods have no managed body, and
 * each DispId ties a method to its dispatch member. Strings cross as BSTR, and object arguments
 * cross as IDispatch pointers or VARIANTs, as their MarshalAs attributes say.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Eureka
{
	/// <summary>
	/// TypeLibType(2) is the FCanCreate flag, which marks this coclass as creatable. The same flag
	/// and the same attribute pattern repeat on every class below, so a new wrapper added here
	/// should copy the full set.
	/// </summary>
	[Guid("63DF3E8C-6C87-471F-A23D-56A57BE8A22A")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class RectangularGridClass : IEurekaRectangularGridDisp, RectangularGrid
	{
		/// <summary>
		/// The face argument is marshaled as an IDispatch pointer, so it must be a COM object that
		/// supports dispatch, not an arbitrary managed object.
		/// </summary>
		[DispId(5)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool FitOnFace([MarshalAs(UnmanagedType.IDispatch)] object face);
	}

	[Guid("F7A0B799-C062-41A6-B3D1-6FA70FC2A4CE")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class ReversePostClass : IEurekaReversePostDisp, ReversePost
	{
		/// <summary>
		/// Path is sent as a BSTR. The bool result is returned to the caller as the native method
		/// gives it.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool Save([MarshalAs(UnmanagedType.BStr)] string Path);
	}

	[Guid("B2193474-DE96-49A8-87B5-2A9EE12E951C")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class SetupClass : IEurekaSetupDisp, Setup
	{
		/// <summary>
		/// Load takes no arguments, so whatever it loads must already be set on this object through
		/// its interfaces before the call.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool Load();
	}

	/// <summary>
	/// Its Guid differs from SetupClass's by one digit only. When editing either class, take care
	/// not to swap the two.
	/// </summary>
	[Guid("B2193475-DE96-49A8-87B5-2A9EE12E951C")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class SetupsClass : IEurekaSetupsDisp, Setups
	{
		/// <summary>
		/// Index is marshaled as a VARIANT, so any type the native collection accepts can be
		/// passed. The result comes back as a late-bound IDispatch object, which callers must cast
		/// to the interface they expect.
		/// </summary>
		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object Item([MarshalAs(UnmanagedType.Struct)] object Index);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void RemoveAll();

		/// <summary>
		/// Add takes only a name as a BSTR and returns the created entry as IDispatch, in the same
		/// form that Item returns.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object Add([MarshalAs(UnmanagedType.BStr)] string Name);
	}

	/// <summary>
	/// Shape wrapper. Its methods mix plain values, IDispatch objects and optional VARIANTs, so
	/// each argument below must match the marshaling declared on it.
	/// </summary>
	[Guid("9A5B4748-EB42-4267-AE99-60EEE8240931")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class ShapeClass : IEurekaShapeDisp, Shape
	{
		[DispId(8)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool Save([MarshalAs(UnmanagedType.BStr)] string FilePath, [MarshalAs(UnmanagedType.BStr)] string Options);

		[DispId(9)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Hilight(int Type);

		[DispId(10)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool IsStock();

		[DispId(14)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void OpenAssembleDialog();

		/// <summary>
		/// Both arguments are optional VARIANTs, so C# callers may leave them out. Unlike the
		/// collection Item methods, the result is typed as the EurekaVec3d interface rather than as
		/// IDispatch.
		/// </summary>
		[DispId(15)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern EurekaVec3d GetVertex([MarshalAs(UnmanagedType.Struct)] [Optional] object Message, [MarshalAs(UnmanagedType.Struct)] [Optional] object csys);

		/// <summary>
		/// All eighteen doubles are passed by position: nine coordinates for p1, p2 and p3, then
		/// nine for r1, r2 and r3, each as x, y, z. Reordering them here or at a call site silently
		/// changes which coordinates the native side receives.
		/// </summary>
		[DispId(16)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool AlignBy3Points(double p1x, double p1y, double p1z, double p2x, double p2y, double p2z, double p3x, double p3y, double p3z, double r1x, double r1y, double r1z, double r2x, double r2y, double r2z, double r3x, double r3y, double r3z);

		[DispId(18)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Parameter GetParameter([MarshalAs(UnmanagedType.BStr)] string Name);

		[DispId(19)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern face GetFace([MarshalAs(UnmanagedType.Struct)] [Optional] object Message, [MarshalAs(UnmanagedType.Struct)] [Optional] object csys);

		/// <summary>
		/// All six arguments must be COM objects that support IDispatch. They are passed in the
		/// order a1, a2, a3, then b1, b2, b3.
		/// </summary>
		[DispId(20)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool AlignBy3Planes([MarshalAs(UnmanagedType.IDispatch)] object a1, [MarshalAs(UnmanagedType.IDispatch)] object a2, [MarshalAs(UnmanagedType.IDispatch)] object a3, [MarshalAs(UnmanagedType.IDispatch)] object b1, [MarshalAs(UnmanagedType.IDispatch)] object b2, [MarshalAs(UnmanagedType.IDispatch)] object b3);

		[DispId(21)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Circle3d GetCircleBy3Points([MarshalAs(UnmanagedType.Struct)] [Optional] object Message, [MarshalAs(UnmanagedType.Struct)] [Optional] object csys);

		/// <summary>
		/// Plane is required and passed as IDispatch. Settings is an optional VARIANT that callers
		/// may omit.
		/// </summary>
		[DispId(22)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void SetSlice([MarshalAs(UnmanagedType.IDispatch)] object Plane, [MarshalAs(UnmanagedType.Struct)] [Optional] object Settings);

		[DispId(23)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Compare([MarshalAs(UnmanagedType.IDispatch)] object pOtherShape, [MarshalAs(UnmanagedType.Struct)] [Optional] object reserved);

		/// <summary>
		/// bLocal is marshaled with the default rules for bool.
		/// </summary>
		[DispId(24)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void AttachToNode([MarshalAs(UnmanagedType.IDispatch)] object pNode, bool bLocal);

		/// <summary>
		/// Both the node and the pose go across as IDispatch. ShapesClass declares a member with
		/// the same name and parameters.
		/// </summary>
		[DispId(25)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void AttachToNodeAndSetPose([MarshalAs(UnmanagedType.IDispatch)] object pNode, [MarshalAs(UnmanagedType.IDispatch)] object pPose);
	}

	/// <summary>
	/// Collection wrapper. Item returns an entry as IDispatch, while FilterByName returns another
	/// Shapes collection, so filters can be chained.
	/// </summary>
	[Guid("618F7D04-11BF-4C5B-AAAF-4363A990EF02")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class ShapesClass : IEurekaShapesDisp, Shapes
	{
		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object Item([MarshalAs(UnmanagedType.Struct)] object Index);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void AttachToNode([MarshalAs(UnmanagedType.IDispatch)] object pNode, bool bLocal);

		/// <summary>
		/// Returns a typed Shapes interface, so the result can be used again with Item,
		/// FilterByName or the attach methods.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Shapes FilterByName([MarshalAs(UnmanagedType.BStr)] string ShapeName);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void AttachToNodeAndSetPose([MarshalAs(UnmanagedType.IDispatch)] object pNode, [MarshalAs(UnmanagedType.IDispatch)] object pPose);
	}

	[Guid("541BCBF8-2FFD-493E-A83E-D44B2289ECF5")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class SimRecorderClass : IEurekaSimRecorderDisp, SimRecorder
	{
		/// <summary>
		/// FilePath is sent as a BSTR. The bool result is handed back to the caller as the native
		/// method gives it.
		/// </summary>
		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool Save([MarshalAs(UnmanagedType.BStr)] string FilePath);
	}

	/// <summary>
	/// Simulation control wrapper. Its four methods return nothing, so no result comes back through
	/// these signatures.
	/// </summary>
	[Guid("50758C33-357C-4C96-B2AE-5FE69710F4C8")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class SimulationClass : IEurekaSimulationDisp, Simulation
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Start([MarshalAs(UnmanagedType.Struct)] [Optional] object mode, [MarshalAs(UnmanagedType.Struct)] [Optional] object @async, [MarshalAs(UnmanagedType.Struct)] [Optional] object options_flags);

		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Terminate();

		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Suspend();

		/// <summary>
		/// Takes only the optional async VARIANT, which matches the second argument of Start.
		/// </summary>
		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Restart([MarshalAs(UnmanagedType.Struct)] [Optional] object @async);
	}

	[Guid("76504E12-1E9A-4FA7-A20A-0B9E5B657D04")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class StatusBarClass : IEurekaStatusBarDisp, StatusBar
	{
		/// <summary>
		/// All four values are passed as plain 32-bit integers. No range checks happen on the
		/// managed side.
		/// </summary>
		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void SetProgress(int Pos, int Range, int bkColor, int barColor);
	}

	/// <summary>
	/// Text editing wrapper. Positions and line indexes are plain ints handed straight to the
	/// native side.
	/// </summary>
	[Guid("CFFACC10-ADCE-4F5A-9F65-E2B2D4A24B0C")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class TextSelectionClass : IEurekaTextSelectionDisp, TextSelection
	{
		[DispId(7)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void GotoPos(int iPos);

		[DispId(8)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void GotoLine(int iLine);

		[DispId(9)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Insert([MarshalAs(UnmanagedType.BStr)] string Text);

		[DispId(10)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void SelectAll();

		[DispId(11)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void Delete();

		/// <summary>
		/// This and GetLineEndPos both take a line index and return an int position, so their
		/// results can be passed to GotoPos.
		/// </summary>
		[DispId(12)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern int GetLineStartPos(int LineIndex);

		[DispId(13)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern int GetLineEndPos(int LineIndex);
	}

	[Guid("F85AC9A9-D9D2-43F4-A1AD-7E6249A18B71")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class TextStringsClass : IEurekaTextStringsDisp, TextStrings
	{
		[DispId(2)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object Item([MarshalAs(UnmanagedType.Struct)] object Item);
	}

	/// <summary>
	/// Toolbar wrapper. Buttons and groups are keyed by an integer CommandID, and image files are
	/// given as BSTR paths.
	/// </summary>
	[Guid("BECB91FA-0AEF-425F-946E-6B3AA67E420E")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class ToolBarClass : IEurekaToolBarDisp, ToolBar
	{
		[DispId(3)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool AddButton(int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void RemoveAllButtons();

		/// <summary>
		/// Unlike AddButton, this returns an int rather than a bool.
		/// </summary>
		[DispId(5)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern int AddGroup(int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);

		/// <summary>
		/// GroupID is an int, the same type that AddGroup returns.
		/// </summary>
		[DispId(6)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool AddButtonToGroup(int GroupID, int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);

		[DispId(7)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void AddSeparator();

		[DispId(8)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool RemoveCommand(int CommandID);

		/// <summary>
		/// Like AddButton, but it takes separate image paths for the normal and pressed states.
		/// </summary>
		[DispId(9)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool AddButton2(int CommandID, [MarshalAs(UnmanagedType.BStr)] string NormalImageFile, [MarshalAs(UnmanagedType.BStr)] string PressedImageFile);

		[DispId(10)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern bool SetButtonImage(int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);
	}

	/// <summary>
	/// DefaultMember("Item") together with DispId 0 on Item makes Item the default member, so
	/// late-bound callers can index the collection directly.
	/// </summary>
	[Guid("618F7EE2-11BF-4C5B-AAAF-4363A990EF02")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[DefaultMember("Item")]
	[ComImport]
	public class ToolBarsClass : IEurekaToolbars, ToolBars
	{
		/// <summary>
		/// DispId 0 is the dispatch ID of the default value member. The other collections in this
		/// file use DispId 2 for Item.
		/// </summary>
		[DispId(0)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object Item([MarshalAs(UnmanagedType.Struct)] object Index);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object Add([MarshalAs(UnmanagedType.BStr)] string Name);
	}

	/// <summary>
	/// Tool wrapper. It reads and writes named user parameters whose values cross as VARIANTs.
	/// </summary>
	[Guid("B671FA6E-8038-49EB-B93D-4761BBBD0B5C")]
	[TypeLibType(2)]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class ToolClass : IEurekaToolDisp, Tool
	{
		/// <summary>
		/// Value is marshaled as a VARIANT, so the native side receives both the value and its
		/// type.
		/// </summary>
		[DispId(16)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		public virtual extern void SetUserParamValue([MarshalAs(UnmanagedType.BStr)] string Name, [MarshalAs(UnmanagedType.Struct)] object Value);

		/// <summary>
		/// The VARIANT result is converted to a managed object. Callers must cast it to the type
		/// they expect.
		/// </summary>
		[DispId(17)]
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Struct)]
		public virtual extern object GetUserParamValue([MarshalAs(UnmanagedType.BStr)] string Name);
	}
}
