#pragma warning disable 108, 114, 1591

namespace Eureka {
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// FDispatchable together with InterfaceIsIDispatch makes this a pure dispinterface; the GUID
    /// has to equal the server's interface identifier, or casting a COM object to this type fails
    /// with an invalid cast.
    /// </summary>
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("63DF3E8D-6C87-471F-A23D-56A57BE8A22A")]
    [ComImportAttribute()]
    public interface IEurekaRectangularGridDisp {
        
        /// <summary>
        /// The DispId, not the method name or declaration order, picks the server member that gets
        /// invoked, so 5 must match the server's number; a different value calls some other member
        /// or raises a dispatch error.
        /// </summary>
        [DispIdAttribute(5)]
        bool FitOnFace([MarshalAs(UnmanagedType.IDispatch)] object face);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("F7A0B79A-C061-41A6-B3D1-6FA70FC2A4CE")]
    [ComImportAttribute()]
    public interface IEurekaReversePostDisp {
        
        /// <summary>
        /// Path is converted to a BSTR for the call, and the server's boolean reply comes back as a
        /// managed bool.
        /// </summary>
        [DispIdAttribute(3)]
        bool Save([MarshalAs(UnmanagedType.BStr)] string Path);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("B2193473-DE96-49A8-87B5-2A9EE12E951C")]
    [ComImportAttribute()]
    public interface IEurekaSetupDisp {
        
        /// <summary>
        /// Takes no arguments, so the whole call is just Invoke on DispId 4 with an empty argument
        /// list.
        /// </summary>
        [DispIdAttribute(4)]
        bool Load();
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("B2193476-DE96-49A8-87B5-2A9EE12E951C")]
    [ComImportAttribute()]
    public interface IEurekaSetupsDisp {
        
        /// <summary>
        /// Index is marshaled as a VARIANT, so numeric and string values both pass through; which
        /// kinds the server accepts is up to the server. The result arrives as a bare dispatch
        /// object that the caller must cast to the interface it expects.
        /// </summary>
        [DispIdAttribute(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Item([MarshalAs(UnmanagedType.Struct)] object Index);
        
        [DispIdAttribute(3)]
        void RemoveAll();
        
        /// <summary>
        /// Like Item, the new entry is returned as an untyped dispatch object that the caller
        /// casts.
        /// </summary>
        [DispIdAttribute(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Add([MarshalAs(UnmanagedType.BStr)] string Name);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("3F71AA20-01AC-48ED-B772-D8350946A654")]
    [ComImportAttribute()]
    public interface IEurekaShapeDisp {
        
        /// <summary>
        /// Both the file path and the options string go over as separate BSTRs, in this order.
        /// </summary>
        [DispIdAttribute(8)]
        bool Save([MarshalAs(UnmanagedType.BStr)] string FilePath, [MarshalAs(UnmanagedType.BStr)] string Options);
        
        [DispIdAttribute(9)]
        void Hilight(int Type);
        
        [DispIdAttribute(10)]
        bool IsStock();
        
        [DispIdAttribute(14)]
        void OpenAssembleDialog();
        
        /// <summary>
        /// Both arguments are optional VARIANTs that a caller may leave out. The return is
        /// marshaled as a typed interface, so unlike Item the result needs no cast.
        /// </summary>
        [DispIdAttribute(15)]
        [return: MarshalAs(UnmanagedType.Interface)]
        EurekaVec3d GetVertex([Optional()] [MarshalAs(UnmanagedType.Struct)] object Message, [Optional()] [MarshalAs(UnmanagedType.Struct)] object csys);
        
        /// <summary>
        /// Eighteen doubles are passed by position: points p1, p2, p3 and then r1, r2, r3, each as
        /// x, y, z. Swapping any two changes what the server receives, and no error is raised.
        /// </summary>
        [DispIdAttribute(16)]
        bool AlignBy3Points(double p1x, double p1y, double p1z, 
                            double p2x, double p2y, double p2z, 
                            double p3x, double p3y, double p3z, 
                            double r1x, double r1y, double r1z, 
                            double r2x, double r2y, double r2z, 
                            double r3x, double r3y, double r3z);
        
        [DispIdAttribute(18)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Parameter GetParameter([MarshalAs(UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// Follows the same optional Message and csys pattern as GetVertex but returns the face
        /// type.
        /// </summary>
        [DispIdAttribute(19)]
        [return: MarshalAs(UnmanagedType.Interface)]
        face GetFace([Optional()] [MarshalAs(UnmanagedType.Struct)] object Message, [Optional()] [MarshalAs(UnmanagedType.Struct)] object csys);
        
        /// <summary>
        /// Six dispatch pointers are passed by position, a1 to a3 followed by b1 to b3, so argument
        /// order carries meaning here as well.
        /// </summary>
        [DispIdAttribute(20)]
        bool AlignBy3Planes([MarshalAs(UnmanagedType.IDispatch)] object a1, [MarshalAs(UnmanagedType.IDispatch)] object a2, 
                            [MarshalAs(UnmanagedType.IDispatch)] object a3, [MarshalAs(UnmanagedType.IDispatch)] object b1, 
                            [MarshalAs(UnmanagedType.IDispatch)] object b2, [MarshalAs(UnmanagedType.IDispatch)] object b3);
        
        [DispIdAttribute(21)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Circle3d GetCircleBy3Points([Optional()] [MarshalAs(UnmanagedType.Struct)] object Message, [Optional()] [MarshalAs(UnmanagedType.Struct)] object csys);
        
        /// <summary>
        /// Plane is required and Settings is an optional VARIANT, so a caller can pass just the
        /// plane.
        /// </summary>
        [DispIdAttribute(22)]
        void SetSlice([MarshalAs(UnmanagedType.IDispatch)] object Plane, [Optional()] [MarshalAs(UnmanagedType.Struct)] object Settings);
        
        /// <summary>
        /// The reserved argument is optional and can be left out.
        /// </summary>
        [DispIdAttribute(23)]
        void Compare([MarshalAs(UnmanagedType.IDispatch)] object pOtherShape, [Optional()] [MarshalAs(UnmanagedType.Struct)] object reserved);
        
        /// <summary>
        /// bLocal is a plain bool, passed to the server as a COM boolean.
        /// </summary>
        [DispIdAttribute(24)]
        void AttachToNode([MarshalAs(UnmanagedType.IDispatch)] object pNode, bool bLocal);

        /// <summary>
        /// Takes both the node and the pose as dispatch pointers, where AttachToNode takes a bool
        /// flag instead.
        /// </summary>
        [DispIdAttribute(25)]
        void AttachToNodeAndSetPose([MarshalAs(UnmanagedType.IDispatch)] object pNode, [MarshalAs(UnmanagedType.IDispatch)] object pPose);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("F332FEE9-7144-4708-BDB3-6336D680CC1A")]
    [ComImportAttribute()]
    public interface IEurekaShapesDisp {
        
        /// <summary>
        /// Same VARIANT index and untyped dispatch return as the setups collection's Item.
        /// </summary>
        [DispIdAttribute(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Item([MarshalAs(UnmanagedType.Struct)] object Index);
        
        [DispIdAttribute(3)]
        void AttachToNode([MarshalAs(UnmanagedType.IDispatch)] object pNode, bool bLocal);

        /// <summary>
        /// Unlike Item, the filtered result is returned as the typed Shapes interface.
        /// </summary>
        [DispIdAttribute(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Shapes FilterByName([MarshalAs(UnmanagedType.BStr)] string ShapeName);

        [DispIdAttribute(5)]
        void AttachToNodeAndSetPose([MarshalAs(UnmanagedType.IDispatch)] object pNode, [MarshalAs(UnmanagedType.IDispatch)] object pPose);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("03AE9AA5-02C7-4B3A-8904-2DD912F4DADF")]
    [ComImportAttribute()]
    public interface IEurekaSimRecorderDisp {
        
        [DispIdAttribute(3)]
        bool Save([MarshalAs(UnmanagedType.BStr)] string FilePath);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("8F9CACFC-CAAD-4E64-AB14-B6FC81DD80D6")]
    [ComImportAttribute()]
    public interface IEurekaSimulationDisp {
        
        /// <summary>
        /// All three arguments are optional VARIANTs, so Start() with no arguments is a valid call.
        /// </summary>
        [DispIdAttribute(1)]
        void Start([Optional()] [MarshalAs(UnmanagedType.Struct)] object mode, [Optional()] [MarshalAs(UnmanagedType.Struct)] object async, [Optional()] [MarshalAs(UnmanagedType.Struct)] object options_flags);
        
        [DispIdAttribute(2)]
        void Terminate();
        
        [DispIdAttribute(3)]
        void Suspend();
        
        /// <summary>
        /// The async argument is optional, as it is in Start.
        /// </summary>
        [DispIdAttribute(4)]
        void Restart([Optional()] [MarshalAs(UnmanagedType.Struct)] object async);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("275415E9-BAB7-4313-AFAA-7E67AE975B51")]
    [ComImportAttribute()]
    public interface IEurekaStatusBarDisp {
        
        /// <summary>
        /// All four values are passed to the server as plain ints; nothing on the managed side
        /// checks Pos against Range or the colour values.
        /// </summary>
        [DispIdAttribute(2)]
        void SetProgress(int Pos, int Range, int bkColor, int barColor);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("CFFACC09-ADCE-4F5A-9F65-E2B2D4A24B0C")]
    [ComImportAttribute()]
    public interface IEurekaTextSelectionDisp {
        
        /// <summary>
        /// iPos is passed through unchanged; any range check happens in the server.
        /// </summary>
        [DispIdAttribute(7)]
        void GotoPos(int iPos);
        
        [DispIdAttribute(8)]
        void GotoLine(int iLine);
        
        [DispIdAttribute(9)]
        void Insert([MarshalAs(UnmanagedType.BStr)] string Text);
        
        [DispIdAttribute(10)]
        void SelectAll();
        
        [DispIdAttribute(11)]
        void Delete();

        /// <summary>
        /// Returns an int position for LineIndex; GetLineEndPos takes the same kind of index.
        /// </summary>
        [DispIdAttribute(12)]
        int GetLineStartPos(int LineIndex);

        [DispIdAttribute(13)]
        int GetLineEndPos(int LineIndex);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("F85AC9A8-D9D2-43F4-A1AD-7E6249A18B71")]
    [ComImportAttribute()]
    public interface IEurekaTextStringsDisp {
        
        /// <summary>
        /// The parameter has the same name as the method, which C# allows; it is passed as a
        /// VARIANT.
        /// </summary>
        [DispIdAttribute(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Item([MarshalAs(UnmanagedType.Struct)] object Item);  // VARIANT
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("182F131D-B29F-4DC9-9B36-21EB872FE83D")]
    [ComImportAttribute()]
    public interface IEurekaToolBarDisp {
        
        /// <summary>
        /// ButtonImageFile is sent as a BSTR and the bool reply comes back as the result.
        /// </summary>
        [DispIdAttribute(3)]
        bool AddButton(int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);
        
        [DispIdAttribute(4)]
        void RemoveAllButtons();
        
        /// <summary>
        /// Unlike AddButton, this returns an int instead of a bool.
        /// </summary>
        [DispIdAttribute(5)]
        int AddGroup(int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);
        
        /// <summary>
        /// GroupID is an int, the same type that AddGroup returns.
        /// </summary>
        [DispIdAttribute(6)]
        bool AddButtonToGroup(int GroupID, int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);
        
        [DispIdAttribute(7)]
        void AddSeparator();
        
        [DispIdAttribute(8)]
        bool RemoveCommand(int CommandID);
        
        /// <summary>
        /// Takes two image paths, for the normal and the pressed state, where AddButton takes one.
        /// </summary>
        [DispIdAttribute(9)]
        bool AddButton2(int CommandID, [MarshalAs(UnmanagedType.BStr)] string NormalImageFile, [MarshalAs(UnmanagedType.BStr)] string PressedImageFile);
        
        [DispIdAttribute(10)]
        bool SetButtonImage(int CommandID, [MarshalAs(UnmanagedType.BStr)] string ButtonImageFile);
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("71EF8D90-BAF9-4EDB-88A1-17853E2166CE")]
    [ComImportAttribute()]
    public interface IEurekaToolDisp {

        /// <summary>
        /// Value can be any type that converts to a VARIANT; the server receives it together with
        /// the BSTR name.
        /// </summary>
        [DispIdAttribute(16)]
        void SetUserParamValue([MarshalAs(UnmanagedType.BStr)] string Name, [MarshalAs(UnmanagedType.Struct)] object Value);  // VARIANT
        
        /// <summary>
        /// Returns the value as an object unpacked from a VARIANT, so the caller must check or
        /// convert its runtime type.
        /// </summary>
        [DispIdAttribute(17)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetUserParamValue([MarshalAs(UnmanagedType.BStr)] string Name);  // VARIANT
    }
    
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("FC618025-2F70-4628-BC15-E8C561E4B274")]
    [ComImportAttribute()]
    public interface IEurekaToolLibraryDisp {
        
        /// <summary>
        /// FileType is an optional VARIANT, so a caller can pass only the path.
        /// </summary>
        [DispIdAttribute(3)]
        bool ReadFromFile([MarshalAs(UnmanagedType.BStr)] string Path, [Optional()] [MarshalAs(UnmanagedType.Struct)] object FileType);  // VARIANT
        
        /// <summary>
        /// ToolCode is a VARIANT key, and the tool comes back as the typed Tool interface.
        /// </summary>
        [DispIdAttribute(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Tool GetTool([MarshalAs(UnmanagedType.Struct)] object ToolCode);  // VARIANT
        
        [DispIdAttribute(5)]
        bool ReadXml([MarshalAs(UnmanagedType.BStr)] string xml);
        
        [DispIdAttribute(6)]
        void RemoveAllTools();
        
        [DispIdAttribute(7)]
        bool WriteToFile([MarshalAs(UnmanagedType.BStr)] string Path);
        
        /// <summary>
        /// Only FullType is required; Code and AdditionalXml are optional VARIANTs that may be left
        /// out.
        /// </summary>
        [DispIdAttribute(8)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Tool AddTool([MarshalAs(UnmanagedType.Struct)] object FullType, [Optional()] [MarshalAs(UnmanagedType.Struct)] object Code, [Optional()] [MarshalAs(UnmanagedType.Struct)] object AdditionalXml);  // VARIANT
        
        /// <summary>
        /// Takes the same optional FileType argument as ReadFromFile.
        /// </summary>
        [DispIdAttribute(9)]
        bool ImportFromFile([MarshalAs(UnmanagedType.BStr)] string Path, [Optional()] [MarshalAs(UnmanagedType.Struct)] object FileType);  // VARIANT
        
        /// <summary>
        /// The BSTR result is turned into a managed string.
        /// </summary>
        [DispIdAttribute(10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string SelectTool();
        
        /// <summary>
        /// ToolCode is passed as a VARIANT, in the same way as in GetTool.
        /// </summary>
        [DispIdAttribute(11)]
        bool RemoveTool([MarshalAs(UnmanagedType.Struct)] object ToolCode);  // VARIANT
    }
}
#pragma warning restore 1591
