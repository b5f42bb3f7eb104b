/*
 * Scans one DLL for public classes whose public fields or properties carry names from a given
 * list, and publishes the matches in the current AppDomain's data under "ScannedNames".
 * SetValidNames supplies the list and FileName the path loaded through Assembly.LoadFrom; both
 * must be set before ScanDll. The result types are serializable so the data can be stored in the
 * domain.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Autodesk.iLogic.Exec
{
    [Serializable]
	public class AssemblyWithClassInfo
	{
        public string FileName { get; set; }
        public IClassesReceiver Receiver { get; set; }

        public IList<NameWithReadOnlySetting> ValidNames { get; private set; }

        public void SetValidNames(List<NameWithReadOnlySetting> value)
        {
            ValidNames = value;
        }

        /// <summary>
        /// A list is always stored, even when it is empty because nothing matched or the scan
        /// failed.
        /// </summary>
        public void ScanDll()
        {
            List<ClassWithFieldNames> scannedClasses = new List<ClassWithFieldNames>();
            ScanDllInner(FileName, ValidNames, scannedClasses);
            AppDomain.CurrentDomain.SetData("ScannedNames", scannedClasses);
        }

        private static void ScanDllInner(string dllName,
            IEnumerable<NameWithReadOnlySetting> validNames,
            ICollection<ClassWithFieldNames> classes)
        {
            // Any failure, such as a missing file or a type load error, is swallowed; classes
            // collected before the failure remain in the result.
            try
            {
                Assembly a = Assembly.LoadFrom(dllName);
                Type[] types = a.GetTypes();

                foreach (Type t in types)
                {
                    // Type.IsPublic is false for nested types, so only public top-level classes
                    // are scanned.
                    if (t.IsPublic && t.IsClass)
                    {
                        // GetMembers returns public instance and static members, including
                        // inherited ones.
                        MemberInfo[] members = t.GetMembers();
                        ClassWithFieldNames cwfn = new ClassWithFieldNames();
                        cwfn.ClassName = t.Name;
                        cwfn.ClassFullName = t.FullName;
                        cwfn.SetFieldNames(new List<NameWithReadOnlySetting>());

                        foreach (MemberInfo member in members)
                        {
                            string memberType = member.MemberType.ToString();
                            // Only fields and properties are matched; methods, events and
                            // constructors are ignored.
                            if (memberType == "Field" || memberType == "Property")
                            {
                                var validName = FindValidName(member.Name, validNames);
                                if (validName != null)
                                {
                                    cwfn.FieldNames.Add(validName);
                                }
                            }
                        }
                        // Classes with no matching name are left out of the result.
                        if (cwfn.FieldNames.Count > 0)
                        {
                            classes.Add(cwfn);
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The match is ordinal and case-sensitive, and the first entry with that name wins, so
        /// later duplicates are never returned.
        /// </summary>
        private static NameWithReadOnlySetting FindValidName(string fieldName, IEnumerable<NameWithReadOnlySetting> validNames)
        {
            foreach (NameWithReadOnlySetting valid in validNames)
            {
                if (string.Equals(fieldName, valid.Name, StringComparison.Ordinal))
                {
                    return valid;
                }
            }
            return null;
        }
	}

    [Serializable]
    public class ClassWithFieldNames
    {
        public string ClassName { get; internal set; }
        public string ClassFullName { get; internal set; }

        private List<NameWithReadOnlySetting> m_fieldNames;

        public IList<NameWithReadOnlySetting> FieldNames
        {
            get { return m_fieldNames; }
        }

        internal void SetFieldNames(List<NameWithReadOnlySetting> value)
        {
            m_fieldNames = value;
        }
    }

    [Serializable]
    public class NameWithReadOnlySetting
    {
        public NameWithReadOnlySetting()
        {
        }

        public NameWithReadOnlySetting(string name, bool readonlyA)
        {
            Name = name;
            ReadOnly = readonlyA;
        }

        public string Name { get; private set; }
        public bool ReadOnly { get; private set; }
    }
}
