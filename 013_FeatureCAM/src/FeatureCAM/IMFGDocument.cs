/*
 * Declares the base COM document interface, exposing only a read-only Name that is also its
 * default member; IFMDocument extends it and redeclares Name under the same DispId 0.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace FeatureCAM
{
    [ComImport, DefaultMember("Name"), Guid("39B6F4CC-CC5D-4E60-90DA-6C23989836C0")]
    public interface IMFGDocument
    {
        [DispId(0)] string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        
    }
}
