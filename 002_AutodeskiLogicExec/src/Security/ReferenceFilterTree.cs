/*
 * Data contract types for a tree of reference filters: the tree holds one AssemblyFilter per
 * assembly, and each filter has a name, an allowed flag, a derived-type flag and optional
 * children. AllowedAssemblyReferences.Initialize uses each AssemblyFilter's AssemblyName as a key.
 * ReferenceFilterPath collects names along a walk, and its Allowed value comes from the last
 * filter added.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace Autodesk.iLogic.Exec.Security
{
    // Keeping the order number for each DataMemberAttribute is good, 
    // because it keeps the names in a logical order.
    [DataContract]
    class ReferenceFilter
    {
        [DataMember(Order = 1)]
        internal string Name { get; set; }
        [DataMember(Order = 2)]
        internal bool Allowed { get; set; }
        /// <summary>
        /// Shares Order 2 with Allowed; DataContractSerializer sorts members with equal Order
        /// alphabetically, so Allowed comes first.
        /// </summary>
        [DataMember(Order = 2)]
        internal bool ApplyToDerivedTypes { get; set; }
        /// <summary>
        /// A null list is not written, so a leaf read back has null Children; test with HasChildren
        /// instead.
        /// </summary>
        [DataMember(Order = 3, EmitDefaultValue = false)]
        internal List<ReferenceFilter> Children { get; set; }
        /// <summary>
        /// False is the default value and is not written.
        /// </summary>
        [DataMember(Order = 4, EmitDefaultValue = false)]
        internal bool Hidden { get; set; }

        internal ReferenceFilter() { }

        internal bool HasChildren
        {
            get { return this.Children != null && this.Children.Count > 0; }
        }
    }

    [DataContract]
    class AssemblyFilter : ReferenceFilter
    {
        /// <summary>
        /// Key that AllowedAssemblyReferences uses to look up the assembly's permitted name.
        /// </summary>
        [DataMember(Order = 0)]
        internal string AssemblyName { get; set; }

        internal AssemblyFilter() { }
    }
    
    [DataContract]
    class ReferenceFilterTree
    {
        [DataMember]
        internal List<AssemblyFilter> AssemblyFilters { get; set; }
    }

    class ReferenceFilterPath
    {
        internal List<string> Path { get; set; }
        internal bool Allowed { get; set; }
        internal bool MatchedTypeOrMember { get; set; }

        internal ReferenceFilterPath()
        {
            this.Path = new List<string>();
        }
        internal ReferenceFilterPath(string topNode)
        {
            this.Path = new List<string> { topNode };
        }
        /// <summary>
        /// Each filter overwrites Allowed, so the deepest filter added decides; the string overload
        /// leaves Allowed unchanged.
        /// </summary>
        internal void Add(ReferenceFilter filter)
        {
            this.Path.Add(filter.Name);
            this.Allowed = filter.Allowed;
        }
        internal void Add(string name)
        {
            this.Path.Add(name);
        }
        /// <summary>
        /// For example, the path ["System", "IO", "File"] gives "System.IO.File".
        /// </summary>
        internal string DisplayName { get { return string.Join(".", this.Path); } }

        /// <summary>
        /// Returns a new object on each access, with an empty path and Allowed set to true.
        /// </summary>
        internal static ReferenceFilterPath EmptyTrue { get { return new ReferenceFilterPath { Allowed = true }; } }
    }
}
