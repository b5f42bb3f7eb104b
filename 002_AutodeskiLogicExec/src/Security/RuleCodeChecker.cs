/*
 * Scans a compiled rule assembly with Mono.Cecil and returns the names of what it forbids. These
 * are rejected assembly references, types with COM interop attributes, P/Invoke methods, called
 * methods that a JSON whitelist tree rejects, and late-bound member access through the Visual
 * Basic runtime that matches listed unsafe names. The static constructor loads the tree once from
 * an embedded resource. Check walks each module, type and method body, and CheckCalls sends each
 * called method to CheckMethodReference. That method matches the method's name levels against the
 * tree and then against its base types. Any exception becomes a single error entry.
 */
using System.Linq;
using System.Collections.Generic;
using System.Runtime.Serialization.Json;
using System.Reflection;
using System.IO;

using Mono.Cecil;
using Mono.Cecil.Cil;
using System;

namespace Autodesk.iLogic.Exec.Security
{
    /// <summary>
    /// All state is static and shared by every call. The tree, the top-level names and the
    /// dynamic-member table are built once in the static constructor and only read afterwards,
    /// while readerParameters is created on first use.
    /// </summary>
    class RuleCodeChecker
    {
        /// <summary>
        /// Whitelist loaded from the embedded JSON. If loading fails it may stay null, and then
        /// every later method-reference check throws, so Check reports its error entry.
        /// </summary>
        private static ReferenceFilterTree _referenceTree ;
        private static UnsafeDynamicMembers _unsafeDynamicMembers;
        /// <summary>
        /// Names of the direct children of every assembly filter. CheckMethodReference uses it to
        /// decide whether a fallback path gets a second level. Its field initializer runs before
        /// the static constructor body, so LoadTree can add to it.
        /// </summary>
        private static HashSet<string> _topLevelNamespaces = new HashSet<string>();

        /// <summary>
        /// Built lazily by CheckMethodCalls and then reused for every assembly that is read.
        /// </summary>
        private static ReaderParameters readerParameters;

        /// <summary>
        /// Order matters here: the tree has to be loaded before it is handed to
        /// AllowedAssemblyReferences.Initialize, or that call would receive null.
        /// </summary>
        static RuleCodeChecker()
        {
            LoadTree();

            _unsafeDynamicMembers = new UnsafeDynamicMembers();

            AllowedAssemblyReferences.Initialize(_referenceTree);
        }

        /// <summary>
        /// Returns the set of forbidden names found in the assembly file, plus unsafeType when it
        /// is non-null. Any exception, such as an unloaded whitelist or an unexpected metadata
        /// scope, yields a set holding only the SecurityCheckError resource text. So a failed check
        /// never comes back as an empty set.
        /// </summary>
        internal static HashSet<string> Check(string assemblyPath, string unsafeType)
        {
            try
            {
                return CheckMethodCalls(assemblyPath, unsafeType);
            }
            catch (Exception)
            {
                return new HashSet<string> { Properties.Resources.SecurityCheckError };
            }
        }

        /// <summary>
        /// The sets span the whole assembly. checkedCalls makes each distinct method FullName be
        /// judged once. forbiddenCalls gathers whitelist rejections and also serves as the prefix
        /// list AlreadyForbidden consults. otherForbiddenItems gathers everything else, and the two
        /// are merged at the end.
        /// </summary>
        private static HashSet<string> CheckMethodCalls(string assemblyPath, string unsafeType)
        {
            if (readerParameters == null)
            {
                readerParameters = CreateCecilResolverParameters();
            }
            AssemblyDefinition assembly = AssemblyDefinition.ReadAssembly(assemblyPath, readerParameters);

            HashSet<string> checkedCalls = new HashSet<string>();
            HashSet<string> forbiddenCalls = new HashSet<string>();
            HashSet<string> otherForbiddenItems = new HashSet<string>();

            foreach (ModuleDefinition module in assembly.Modules)
            {
                foreach (var assemblyRef in module.AssemblyReferences)
                {
                    // Each referenced assembly rejected by AllowedAssemblyReferences is reported
                    // by its simple name, once per name since the result is a set.
                    if (!AllowedAssemblyReferences.IsAllowed(assemblyRef))
                    {
                        otherForbiddenItems.Add(assemblyRef.Name);
                    }
                }

                // Nested types are checked too, but for those of the compiler's My template, which
                // create their objects through Activator.
                foreach (TypeDefinition typeDef in module.GetTypes().Where(t => !t.FullName.StartsWith("My.MyProject/", StringComparison.Ordinal)))
                {
                    // A type carrying any COM interop attribute is reported by its full name.
                    if (HasUnsafeAttribute(typeDef))
                    {
                        otherForbiddenItems.Add(typeDef.FullName);
                    }

                    foreach (var itfRef in typeDef.Interfaces)
                    {
                        // An implemented interface counts when its reference belongs to this
                        // module and its resolved definition has a COM interop attribute. One such
                        // interface is enough to report the type, hence the break.
                        if (itfRef.Module == module && HasUnsafeAttribute(itfRef.Resolve()))
                        {
                            otherForbiddenItems.Add(typeDef.FullName);
                            break;
                        }
                    }

                    // Every method of every scanned type goes through CheckCalls; nested types are
                    // included because GetTypes flattens them.
                    if (typeDef.HasMethods)
                    {
                        foreach (MethodDefinition methodDef in typeDef.Methods)
                        {
                            CheckCalls(methodDef, checkedCalls, forbiddenCalls, otherForbiddenItems);
                        }
                    }
                }
            }

            // unsafeType is added verbatim, even when the binary scan itself finds nothing.
            if (unsafeType != null)
            {
                otherForbiddenItems.Add(unsafeType);
            }
            forbiddenCalls.UnionWith(otherForbiddenItems);

            return forbiddenCalls;
        }

        /// <summary>
        /// Attribute types are matched by exact full name, so a same-named attribute in another
        /// namespace is not detected. The first match returns true.
        /// </summary>
        private static bool HasUnsafeAttribute(TypeDefinition typeDef)
        {
            foreach (var attribute in typeDef.CustomAttributes)
            {
                string typeName = attribute.AttributeType.FullName;
                if (typeName == @"System.Runtime.InteropServices.CoClassAttribute" ||
                    typeName == @"System.Runtime.InteropServices.TypeLibTypeAttribute" ||
                    typeName == @"System.Runtime.InteropServices.ComImportAttribute" ||
                    typeName == @"System.Runtime.InteropServices.GuidAttribute")
                {
                    // item was imported from type library or is a wrapper for an external object
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Tracks one candidate late-bound property read. Every instruction after the ldstr must
        /// advance the step by exactly one. So the only accepted run is ldstr name, ldc.i4.0,
        /// newarr and three ldnull, which leaves step 6 when the LateGet call arrives. Any other
        /// opcode sets NoMatch, and CheckCalls then drops the state. Because each opcode must
        /// advance the step, the ldc.i4.0 and all three ldnull are in effect required.
        /// </summary>
        private class DynamicCallState
        {
            internal string MemberName { get; private set; }
            internal bool NoMatch { get; private set; }
            internal DynamicCallState(string memberName)
            {
                this.MemberName = memberName;
                step = 0;
            }

            /// <summary>
            /// Count of pattern opcodes matched so far: 0 before the ldstr and 6 after the third
            /// ldnull.
            /// </summary>
            int step;

            internal void AddOpCode(OpCode opCode, bool isLateGet)
            {
                int lastStep = step;

                if (!isLateGet)
                {
                    if (opCode == OpCodes.Ldstr && step == 0) { ++step; } // always, push property name
                    if (opCode == OpCodes.Ldc_I4_0 && step == 1) // optional, push expected count of parameters
                    {
                        ++step;
                    }
                    else if (opCode == OpCodes.Newarr && step == 2) // always, create array of parameters
                    {
                        ++step;
                    }
                    else if (opCode == OpCodes.Ldnull && step >= 3 && step <= 5) // optional, put params in array
                    {
                        ++step;
                    }
                    // Example: at step 2 a newarr makes it 3 and the match continues, but an
                    // ldc.i4.1 leaves it at 2, and a fourth ldnull at step 6 leaves it at 6.
                    if (step != lastStep + 1) NoMatch = true; // number of opertation for pattern not equal to 'lastStep + 1'

                }
                else
                {
                    // The LateGet call itself is accepted only after the full six-opcode prefix.
                    // At any other step the property read is not reported.
                    if (step != 6) NoMatch = true; // number of opertation for pattern not equal to 6
                }
            }

        }

        /// <summary>
        /// Scans one method body. P/Invoke methods are reported by name and not scanned, and
        /// abstract or bodiless methods have nothing to scan. listedDynamicCalls and the
        /// late-binding flag are local to the method, so a listed name in one method and a late
        /// call in another do not combine.
        /// </summary>
        private static void CheckCalls(MethodDefinition method, HashSet<string> checkedCalls, HashSet<string> forbiddenCalls, HashSet<string> otherForbiddenItems)
        {
            DynamicCallState dynamicCall = null;
            HashSet<string> listedDynamicCalls = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            bool hasForbiddenDynamicCalls = false;

            if (method.Attributes.HasFlag(Mono.Cecil.MethodAttributes.PInvokeImpl))
            {
                otherForbiddenItems.Add(method.Name);
                return;
            }
            if (method.Attributes.HasFlag(Mono.Cecil.MethodAttributes.Abstract))
            {
                return;
            }
            if (!method.HasBody)
            {
                return;
            }
            foreach (Instruction instruction in method.Body.Instructions)
            {
                var opCode = instruction.OpCode;

                // Newarr is in this list, but its operand is a type rather than a method. The cast
                // below therefore yields null, and the instruction only reaches the pattern
                // tracker further down.
                if (opCode == OpCodes.Call || opCode == OpCodes.Calli || opCode == OpCodes.Callvirt || opCode == OpCodes.Newobj || opCode == OpCodes.Newarr || opCode == OpCodes.Ldftn || opCode == OpCodes.Ldvirtftn)
                {
                    MethodReference methodCall = instruction.Operand as MethodReference;
                    if (methodCall != null)
                    {
                        // Deduplication by FullName happens before the verdict, so a method is
                        // judged once per assembly however many places call it.
                        if (!checkedCalls.Contains(methodCall.FullName))
                        {
                            checkedCalls.Add(methodCall.FullName);
                            var path = CheckMethodReference(methodCall, forbiddenCalls);
                            // A null path means the reference sits under a name that is already
                            // forbidden, so it is not reported again.
                            if (path != null && !path.Allowed)
                            {
                                forbiddenCalls.Add(path.DisplayName);
                            }
                        }

                        // Any method call ends the tracked pattern. A LateGet at step 6 reports
                        // the property qualified with its prefix from UnsafeDynamicMembers;
                        // anything else just discards the state.
                        if (dynamicCall != null)
                        {
                            if (IsVBLateGet(methodCall))
                            {
                                dynamicCall.AddOpCode(opCode, true);
                                if (!dynamicCall.NoMatch)
                                {
                                    otherForbiddenItems.Add(_unsafeDynamicMembers.GetPropertyFullName(dynamicCall.MemberName));
                                }
                            }

                            // Anticipatoy reset... either we have completed the set of opcodes (all is well) or we have forbidden member addess
                            dynamicCall = null;
                        }

                        if (!hasForbiddenDynamicCalls)
                        {
                            // A listed method name must appear as a string before a LateCall or
                            // LateGet in instruction order to count. Once set, the flag stays for
                            // the rest of the method.
                            if (listedDynamicCalls.Count > 0 && (IsVBLateCall(methodCall) || IsVBLateGet(methodCall)))
                            {
                                // This was a dynamic call, we cannot tell if the dynamic member is forbidden or not.  So if there are any
                                // forbidden dynamic calls used, it will be safer to forbid all of them.
                                hasForbiddenDynamicCalls = true;
                            }
                        }
                    }
                }
                else if (opCode == OpCodes.Ldstr)
                {
                    string name = instruction.Operand as string;

                    // A string naming a watched property starts a new pattern, replacing any in
                    // progress, while a string naming a watched method is only recorded. Both
                    // lookups ignore case.
                    if (_unsafeDynamicMembers.ContainsProperty(name))
                    {
                        dynamicCall = new DynamicCallState(name); // latebinding start with ldstr
                    }
                    else if (_unsafeDynamicMembers.ContainsMethod(name))
                    {
                        listedDynamicCalls.Add(_unsafeDynamicMembers.GetMethodFullName(name));
                    }
                }
                // This also runs for the instruction that created the state, so the ldstr itself
                // moves it to step 1. Any mismatch drops the state at once.
                if (dynamicCall != null)
                {
                    dynamicCall.AddOpCode(opCode, false);
                    if (dynamicCall.NoMatch) dynamicCall = null;
                }
            }

            // Every name listed anywhere in the method is reported, including names seen after the
            // late call. Example: ldstr "DeleteFile" followed later by a LateCall reports
            // DeleteFile with its prefix. Listed names in a method with no late call are not
            // reported.
            if (hasForbiddenDynamicCalls)
            {
                otherForbiddenItems.UnionWith(listedDynamicCalls);
            }
        }

        /// <summary>
        /// Returns the whitelist verdict for one called method, or null to skip it, and methods
        /// declared in the scanned module get EmptyTrue. Otherwise the simple name of the
        /// reference's assembly selects an assembly filter, and its children are matched against
        /// the type's name levels plus the method name. An allowed or type/member-deep result wins
        /// first, then an allowed base-type match, then the explicit result.
        /// </summary>
        private static ReferenceFilterPath CheckMethodReference(MethodReference methodRef, HashSet<string> forbiddenCalls)
        {
            var methodAssembly = GetAssembly(methodRef);
            if (methodAssembly == null)
            {
                return ReferenceFilterPath.EmptyTrue; // Not an assembly reference
            }

            if (_referenceTree == null || _referenceTree.AssemblyFilters == null || _referenceTree.AssemblyFilters.Count == 0)
            {
                throw new InvalidOperationException("Failed to initialize the rule-checking whitelist.");
            }

            // AssemblyNameReference.FullName has the form Name, Version=..., Culture=...,
            // PublicKeyToken=...; its first comma-separated part is the simple name compared with
            // each filter's AssemblyName.
            var asmNameParts = methodAssembly.FullName.Split(',');
            var referenceAssemblyName = asmNameParts[0];
            var keyParts = asmNameParts[3].Split('=');
            var referenceToken = keyParts[1];

            // Example: a call to System.IO.File.Delete gives the levels System, IO, File, Delete.
            // AlreadyForbidden then tests System, System.IO, System.IO.File and
            // System.IO.File.Delete against the names reported so far.
            string[] typeNameLevels = MethodRefGetAllLevels(methodRef);
            if (AlreadyForbidden(typeNameLevels, forbiddenCalls))
            {
                // Avoid testing types underneath an already forbidden type
                return null;
            }

            // Fallback result used when no child filter decides. It holds the first level, plus
            // the second when the first is a known top-level name, so the example yields the path
            // System, IO.
            var path = new ReferenceFilterPath(typeNameLevels[0]);

            // If we find the type name as the first naming level, then try to match the second naming level also (include 'System.[Collections]...')
            if (typeNameLevels.Length > 1 && _topLevelNamespaces.Contains(typeNameLevels[0]))
            {
                path.Add(typeNameLevels[1]);
            }

            // Only the first filter whose AssemblyName equals the simple name is used.
            foreach (var assemblyFilter in _referenceTree.AssemblyFilters)
            {
                if (referenceAssemblyName == assemblyFilter.AssemblyName)
                {
                    if (assemblyFilter.HasChildren)
                    {
                        var typePath = new ReferenceFilterPath();
                        // Called without derived-type testing, MatchType never returns null here.
                        // So when the filter has children, one of the returns below is always
                        // taken.
                        var result = MatchType(typeNameLevels, 0, assemblyFilter.Children, typePath);
                        if (result != null)
                        {
                            if (result.Allowed || result.MatchedTypeOrMember)
                            {
                                return result;
                            }
                        }

                        var basePath = new ReferenceFilterPath();
                        var baseResult = MatchBaseType(methodRef.DeclaringType, assemblyFilter.Children, basePath);

                        // We're going to ignore unallowed base results unless the explicit result was also unallowed.
                        if (baseResult != null && baseResult.Allowed) 
                        {
                            return baseResult;
                        }

                        // At this point, we know the explicit result was not allowed, but at least one
                        // some some base type was not allowed, so we go with the explicit result (which is unallowed).
                        if (result != null) 
                        {
                            return result;
                        }
                    }

                    // Reached only for a filter without children, where the assembly-wide Allowed
                    // value applies to the fallback path.
                    path.Allowed = assemblyFilter.Allowed;
                    return path;
                }
            }
            // No filter names this assembly, so the fallback path is returned with the Allowed
            // value a new ReferenceFilterPath starts with.
            return path; // no match
        }

        /// <summary>
        /// Builds each dotted prefix of the levels in turn and returns true as soon as one is
        /// already in forbiddenCalls. An empty array returns false.
        /// </summary>
        private static bool AlreadyForbidden(string[] typeNameLevels, HashSet<string> forbiddenCalls)
        {
            string typeNamePath = string.Empty;
            for (int i = 0; i < typeNameLevels.Length; ++i)
            {
                if (i > 0)
                {
                    typeNamePath += @".";
                }
                typeNamePath += typeNameLevels[i];
                if (forbiddenCalls.Contains(typeNamePath))
                {
                    return true;
                }
            }
            return false;
        }

        private static string[] TypeReferenceGetAllLevels(TypeReference typeRef)
        {
            // Splits the full type name on every dot. Nested types keep the slash Cecil puts
            // between outer and inner names, so each stays in one level.
            return typeRef.FullName.Split('.');
        }

        private static string[] MethodRefGetAllLevels(MethodReference methodRef)
        {

            var typeParts = TypeReferenceGetAllLevels(methodRef.DeclaringType);
            for (int i = 0; i < typeParts.Length; ++i)
            {
                // Each level is cut at its first backtick or bracket, so List`1 becomes List and
                // Int32[] becomes Int32.
                var iChar = typeParts[i].IndexOfAny(typeNameFilterChars);
                if (iChar >= 0)
                {
                    // Discard type tags that produce multiple qualified names
                    typeParts[i] = typeParts[i].Substring(0, iChar);
                }
            }
            var method = methodRef.Name;
            // The method name is appended as the last level without this trimming.
            var fullNameList = new List<string>(typeParts) { method };
            return fullNameList.ToArray();
        }

        private static char[] typeNameFilterChars = { '`', '[' };

        /// <summary>
        /// Walks the filters level by level. The first filter whose Name equals the current level
        /// is taken, and while levels remain and that filter has children, matching recurses one
        /// level down.
        /// </summary>
        private static ReferenceFilterPath MatchType(string[] typeNameLevels, int level, List<ReferenceFilter> filters, ReferenceFilterPath accumulatedPath, bool testingDerivedType = false)
        {
            foreach (var filter in filters)
            {
                if (filter.Name == typeNameLevels[level])
                {
                    // MatchedTypeOrMember is rewritten at each matched level, so the deepest match
                    // decides. In the four-level File.Delete example, a deepest match at File or
                    // Delete sets it, while one at IO does not.
                    accumulatedPath.Add(filter);

                    // Mark the typepath/methodpath result as type or method.  This tells the client that the match is at some depth that is not the full path.
                    accumulatedPath.MatchedTypeOrMember = level >= typeNameLevels.Length - 2;

                    // Continue matching type tags with this filter
                    if ((level < typeNameLevels.Length - 1) && filter.HasChildren)
                    {
                        return MatchType(typeNameLevels, level + 1, filter.Children, accumulatedPath, testingDerivedType);
                    }

                    // If we've hit the method name, then we've matched the type without the method
                    if (testingDerivedType && accumulatedPath.MatchedTypeOrMember && !filter.ApplyToDerivedTypes)
                    {
                        // When testing a base type, a match that reaches the type or member
                        // through a filter that does not apply to derived types is discarded.
                        return null;
                    }

                    // Done matching type
                    return accumulatedPath;
                }
            }

            // No matching filter at this level, although there may be a match at some lower level

            // Add the current name to the path so that we can record the path if the level is unallowed and is not deeper in the tree.
            accumulatedPath.Add(typeNameLevels[level]);  

            // Reached when no filter matches at this level. The raw name was added just above, so
            // the path shows how far the tree reached plus the first unmatched name.
            return accumulatedPath;
        }

        /// <summary>
        /// Tries each base type from the most basic upward and returns the first allowed match, or
        /// null. Base types are matched by their type name levels alone, without the method name or
        /// backtick trimming.
        /// </summary>
        private static ReferenceFilterPath MatchBaseType(TypeReference typeRef, List<ReferenceFilter> filters, ReferenceFilterPath accumulatedPath)
        {
            var baseTypes = GetBaseTypes(typeRef);
            foreach (var baseType in baseTypes)
            {
                var result = MatchType(TypeReferenceGetAllLevels(baseType), 0, filters, accumulatedPath, true);
                if (result != null)
                {
                    if (result.Allowed)
                    {
                        return result;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Example: for C deriving from B deriving from A, the recursive walk collects B then A,
        /// and reversing gives A, B. System.Object and the type itself are never included.
        /// </summary>
        static List<TypeReference> GetBaseTypes(TypeReference typeRef)
          {
              List<TypeReference> baseTypes = new List<TypeReference>();
              AddBaseType(baseTypes, typeRef);
              baseTypes.Reverse();
              return baseTypes;
          }

        private static void AddBaseType(List<TypeReference> baseTypes, TypeReference typeRef)
        {
            try
            {
                // A type that cannot be resolved, whether by a null result or an exception, ends
                // the chain there and keeps whatever was already collected.
                var typeDef = typeRef.Resolve();
                if (typeDef == null) return; // something was missing

                var baseTypeRef = typeDef.BaseType;
                if (baseTypeRef != null && baseTypeRef.FullName != @"System.Object")
                {
                    baseTypes.Add(baseTypeRef);
                    AddBaseType(baseTypes, baseTypeRef);
                }
            }
            catch (Exception)
            {
                // don't add base types if resolve fails
            }
        }

        private static bool IsVBLateGet(MethodReference methodCall)
        {
            return IsVBLateInvocation(methodCall, "LateGet");
        }

        private static bool IsVBLateCall(MethodReference methodCall)
        {
            return IsVBLateInvocation(methodCall, "LateCall");
        }

        /// <summary>
        /// Any method with the given name in an assembly named Microsoft.VisualBasic counts,
        /// whatever its declaring type.
        /// </summary>
        private static bool IsVBLateInvocation(MethodReference methodCall, string methodName)
        {
            var methodAssembly = GetAssembly(methodCall);
            return (methodAssembly != null && methodAssembly.Name == @"Microsoft.VisualBasic" && methodCall.Name == methodName);
        }

        /// <summary>
        /// Finds where the declaring type is defined. An assembly reference is returned and a type
        /// from the scanned module gives null. A module reference or any other scope throws, which
        /// Check turns into its error result.
        /// </summary>
        private static AssemblyNameReference GetAssembly(MethodReference methodCall)
        {
            IMetadataScope scope = methodCall.DeclaringType.Scope;
            switch (scope.MetadataScopeType)
            {
                case MetadataScopeType.AssemblyNameReference:
                    return scope as AssemblyNameReference;
                case MetadataScopeType.ModuleDefinition:
                    return null; // self module
                case MetadataScopeType.ModuleReference:
                    throw new InvalidOperationException("ModuleReference");
            }
            throw new InvalidOperationException("Unknown scope"); // shouldn't happen
        }

        private static void LoadTree()
        {
            try
            {
                // Any failure here, such as a missing resource or malformed JSON, is only traced.
                // The tree may stay null, and every later CheckMethodReference then throws instead
                // of type initialization failing.
                DataContractJsonSerializer json = new DataContractJsonSerializer(typeof(ReferenceFilterTree));
                Assembly asm = Assembly.GetExecutingAssembly();

                // Name of the manifest resource
                string resourceName = "Autodesk.iLogic.Exec.Resources.ReferenceFilterTree.json";

                using (Stream jsonStream = asm.GetManifestResourceStream(resourceName))
                {
                    _referenceTree = json.ReadObject(jsonStream) as ReferenceFilterTree;
                }
                // Runs only after a successful read, since it walks the loaded AssemblyFilters.
                InitializeTopLevelNamespaces();
            }
            catch (Exception e)
            {
                System.Diagnostics.Trace.WriteLine("Exception: " + e.Message);
            }
        }

        /// <summary>
        /// Collects the names of each assembly filter's direct children into one set; filters with
        /// null Children add nothing.
        /// </summary>
        private static void InitializeTopLevelNamespaces()
        {
            foreach (var assemblyFilter in _referenceTree.AssemblyFilters)
            {
                if (assemblyFilter.Children != null)
                {
                    assemblyFilter.Children.ForEach((child) => _topLevelNamespaces.Add(child.Name));
                };
            }
        }

        /// <summary>
        /// Adds the folder of the assembly defining IRulesHost to the resolver's search path. This
        /// lets Resolve calls on interfaces and base types find assemblies stored there.
        /// </summary>
        private static ReaderParameters CreateCecilResolverParameters()
        {
            var resolver = new DefaultAssemblyResolver();
            string folder = Path.GetDirectoryName(typeof(Interfaces.IRulesHost).Assembly.Location);
            resolver.AddSearchDirectory(folder);
            return new ReaderParameters()
            {
                AssemblyResolver = resolver,
            };
        }
    }
}
