using System;
using System.Reflection;
using System.Runtime.InteropServices;

// General Information about an assembly is controlled through the following 
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.

[assembly: AssemblyTitle("QuickAnalysis")]
[assembly: AssemblyDescription("")]
[assembly: AssemblyCompany("Example Vendor")]
[assembly: AssemblyProduct("QuickAnalysis")]
[assembly: AssemblyCopyright("Copyright ©  Example Vendor 2014")]
[assembly: AssemblyTrademark("")]

[assembly: ComVisible(false)]

// The following GUID is for the ID of the typelib if this project is exposed to COM
[assembly: Guid("b7f09247-1463-43a1-8d24-de5491d6f921")]

// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Build Number
//      Revision

[assembly: AssemblyVersion("13.0.6570.8969")]
[assembly: AssemblyFileVersion("13.0.0.0")]
