#define SET_ASSEMBLY_INFO
#if SET_ASSEMBLY_INFO
using System.Reflection;
using System;

//
// General Information about an assembly is controlled through the following 
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.
//

[assembly: AssemblyTitle("FusionProduction")]
[assembly: AssemblyDescription("")]
[assembly: AssemblyProduct("FusionProduction")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]

// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Build Number
//      Revision
//
[assembly: AssemblyVersion("1.10.0.0")]
[assembly: AssemblyFileVersion("1.10.0.0")]
#endif
