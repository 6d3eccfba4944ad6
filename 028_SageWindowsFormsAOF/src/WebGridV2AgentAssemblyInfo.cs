using System;
using System.Reflection;

//
// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Revision
//      Build Number
//
[assembly: System.Reflection.AssemblyVersion("9.4.0.0")]
