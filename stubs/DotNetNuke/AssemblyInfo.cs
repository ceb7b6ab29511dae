// Stand-in for DNN: the assembly's version (the modules read the version of Globals' assembly).
using System.Reflection;

[assembly: AssemblyVersion("9.4.0.0")]
