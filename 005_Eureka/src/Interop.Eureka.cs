/*
 * Declares managed wrappers for COM classes so that .NET code can create and call them through the
 * runtime's COM interop. Each class carries a CLSID in its Guid attribute and implements two
 * interfaces. Its methods are extern, with no managed body: the runtime forwards each call to the
 * COM object it created or wrapped. Arguments and results cross the boundary as the MarshalAs
 * attributes state: VARIANT for loosely typed indexes, BSTR for strings, and IDispatch or typed
 * interface pointers for returned objects. The classes share no managed state, and none of the
 * declarations here require calls in any particular order.
 */
namespace Eureka {
    /// <summary>
    /// The Breakpoints Class.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("F85F350D-AB66-498C-BC86-E4562C4295E7")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BreakpointsClass : Eureka.IEurekaBreakpointsDisp, Eureka.Breakpoints {
        
        /// <summary>
        /// Returns one element of the collection as a raw IDispatch object, so callers must cast it
        /// to the interface they expect. Index is marshalled as a VARIANT, so either a number or a
        /// name can be passed. For example, a boxed int 1 goes across as a VT_I4 variant and the
        /// string "A" as a VT_BSTR. Whether the COM object accepts a given variant type is decided
        /// on its side.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern object Item([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
    }
    /// <summary>
    /// ComImport with a Guid means that `new CamOperationClass()` asks COM to activate the class
    /// with that CLSID rather than building a managed object. If the class is not registered on the
    /// machine, the constructor fails with a COMException. TypeLibType value 2 is the FCanCreate
    /// flag. ClassInterfaceType.None stops the runtime from generating a class interface, so only
    /// the two listed interfaces are exposed.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("F7A0B77A-C060-41A6-B3D1-6FA70FC2A4CE")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CamOperationClass : Eureka.IEurekaCamOperationDisp, Eureka.CamOperation {
        
        /// <summary>
        /// The int result comes straight from the COM method. Nothing in the managed code gives
        /// that value a meaning, so read it as the COM side defines it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(14)]
        public virtual extern int Edit();
        
        /// <summary>
        /// Like Edit, this returns the COM method's int as is, with no interpretation on the
        /// managed side. DispId 15 is the member id that late-bound IDispatch callers use to reach
        /// it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(15)]
        public virtual extern int GenerateOutput();
        
        /// <summary>
        /// The result is marshalled as a typed interface pointer rather than IDispatch, so it
        /// arrives as a CamOperation and needs no cast. It is a separate runtime-callable wrapper
        /// from the object it was called on.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        [global::System.Runtime.InteropServices.DispIdAttribute(16)]
        public virtual extern Eureka.CamOperation Clone();
        
        /// <summary>
        /// Returns an int from the COM object under DispId 26. The gap after DispId 16 is just how
        /// the ids were assigned, and the managed code depends only on each id matching its member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(26)]
        public virtual extern int GetRefCount();
    }
    /// <summary>
    /// Every method is declared InternalCall with PreserveSig. The runtime dispatches each call to
    /// the underlying COM object instead of running IL, and the managed signature is kept exactly
    /// as written.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("BBA6776B-673E-4810-BF0D-C11ECEFE588B")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CamOperationsClass : Eureka.IEurekaCamOperationsDisp, Eureka.CamOperations {
        
        /// <summary>
        /// Same lookup shape as the other Item members: a VARIANT key in, an IDispatch object out.
        /// The parameter here is named Item, not Index, which matters to callers passing it as a
        /// named argument.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern object Item([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Item);
        
        /// <summary>
        /// Removes the element chosen by the VARIANT Index. Because the method returns void, any
        /// result is reported only through the COM call itself.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void Remove([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
        
        /// <summary>
        /// Takes no arguments and returns nothing. It empties the collection on the COM side, so
        /// Item elements fetched beforehand remain separate wrappers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void RemoveAll();
    }
    /// <summary>
    /// The same activation rules apply: `new CamOperationsLibraryClass()` creates the registered
    /// COM class whose CLSID is in the Guid attribute.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("C282FEEC-23B2-453D-8381-65143DEC7920")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CamOperationsLibraryClass : Eureka.IEurekaCamOperationsLibraryDisp, Eureka.CamOperationsLibrary {
        
        /// <summary>
        /// Only Name is required, and it goes across as a BSTR. The other five parameters are
        /// optional VARIANTs. When a C# caller leaves one out, the compiler passes Type.Missing,
        /// which arrives as a missing-value variant. For example, `AddOperation("Drill")` sends one
        /// BSTR and five missing variants. The result is typed as CamOperation, not IDispatch.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern Eureka.CamOperation AddOperation([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object TypeName, [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object HtmlFile, [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object OutputTemplateFile, [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object IconFile, [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object ImageFile);
    }
    /// <summary>
    /// The members here use DispIds 6 to 11. Each managed member must keep its id so that
    /// late-bound callers reach the same member as early-bound ones.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("26092A1B-EDD2-40D3-BB72-569686E7B9F7")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CamProgramClass : Eureka.IEurekaCamProgramDisp, Eureka.CamProgram {
        
        /// <summary>
        /// Returns a bool reporting the COM method's outcome. The managed code does no checking of
        /// its own before or after the call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern bool WriteOutputFile();
        
        /// <summary>
        /// Returns the COM method's int without interpretation. Hide is the paired call and returns
        /// nothing.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern int Show();
        
        /// <summary>
        /// Has no arguments and no result, so nothing on the managed side shows whether it took
        /// effect.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(8)]
        public virtual extern void Hide();
        
        /// <summary>
        /// Unlike the library's AddOperation, this overload takes only a BSTR name and has no
        /// optional VARIANTs. The new operation comes back as a typed CamOperation interface.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
        [global::System.Runtime.InteropServices.DispIdAttribute(9)]
        public virtual extern Eureka.CamOperation AddOperation([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// The BSTR returned by COM is copied into a managed string, and the marshaller frees the
        /// native BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        [global::System.Runtime.InteropServices.DispIdAttribute(10)]
        public virtual extern string WriteXml();
        
        /// <summary>
        /// FilePath is passed as a BSTR, and the bool result is the COM method's own success flag.
        /// Paths are not validated or normalized in managed code before the call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(11)]
        public virtual extern bool ReadFromFile([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string FilePath);
    }
    /// <summary>
    /// Declares the collection counterpart to CamProgramClass, with lookup and removal members
    /// keyed by VARIANT.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("26092A1D-EDD2-40D3-BB72-569686E7B9F7")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CamProgramsClass : Eureka.IEurekaCamProgramsDisp, Eureka.CamPrograms {
        
        /// <summary>
        /// Looks up an element by a VARIANT key and returns it as IDispatch. Callers cast the
        /// result before using typed members.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern object Item([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Item);
        
        /// <summary>
        /// This collection puts RemoveAll at DispId 3 and Remove at DispId 4, the reverse of
        /// CamOperationsClass. Each class's own ids have to be kept as declared.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void RemoveAll();
        
        /// <summary>
        /// The key is a VARIANT, as in Item. The parameter named Item is the element to remove.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void Remove([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Item);
    }
    /// <summary>
    /// Declares one method, which builds the object from three points passed as IDispatch pointers.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("BD3F6EC8-5E10-4166-85CC-B4134980ECEB")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class Circle3dClass : Eureka.IEurekaCircle3dDisp, Eureka.Circle3d {
        
        /// <summary>
        /// Each point must be a COM object that can be marshalled as IDispatch. Passing a plain
        /// managed value fails in marshalling or on the COM side. The bool result is the COM
        /// method's success flag.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern bool CreateBy3Points([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object p1, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object p2, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] object p3);
    }
    /// <summary>
    /// Exposes only an indexed Item lookup, with the same VARIANT-in, IDispatch-out marshalling as
    /// the other collections.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("19975823-CB70-4176-B690-B021C0C82169")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class CollisionsClass : Eureka.IEurekaCollisionsDisp, Eureka.Collisions {
        
        /// <summary>
        /// Returns the element for Index as an untyped IDispatch object. A cast is needed to use
        /// it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern object Item([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
    }
    /// <summary>
    /// Has the same single-member collection shape as CollisionsClass: lookup by a VARIANT key,
    /// result as IDispatch.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("9BFF3DD8-B55A-4CB7-9C89-A5337B3AA4FA")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class ControllerAxesClass : Eureka.IEurekaControllerAxesDisp, Eureka.ControllerAxes {
        
        /// <summary>
        /// A number or a name can be passed as Index, since it is sent as a VARIANT. Whether a
        /// given key matches an element is decided by the COM object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [global::System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual extern object Item([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object Index);
    }
    /// <summary>
    /// Groups a getter and setter that address an offset by two keys, a VARIANT offsetType and an
    /// int OffsetNumber.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("2FC88C08-2A5A-424C-899C-8724F8D96081")]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class ControllerAxisClass : Eureka.IEurekaControllerAxisDisp, Eureka.ControllerAxis {
        
        /// <summary>
        /// Reads the offset selected by the pair (offsetType, OffsetNumber) and returns it as a
        /// double. offsetType is sent as a VARIANT, so its accepted forms are set by the COM
        /// object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(8)]
        public virtual extern double GetAxisOffset([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object offsetType, int OffsetNumber);
        
        /// <summary>
        /// Writes NewValue to the slot that GetAxisOffset reads with the same offsetType and
        /// OffsetNumber. To read back what was written, pass the same two keys to GetAxisOffset.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig)]
        [global::System.Runtime.InteropServices.DispIdAttribute(9)]
        public virtual extern void SetAxisOffset([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object offsetType, int OffsetNumber, double NewValue);
    }
}
