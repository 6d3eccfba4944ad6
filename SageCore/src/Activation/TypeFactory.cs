using System;
using System.IO;
using System.Reflection;
using Sage.Configuration;

namespace Sage.Activation
{
	/// <summary>
	/// Creates .NET objects from an assembly name and a full type name, the assembly found by
	/// name or loaded from a codebase.
	/// </summary>
	public sealed class TypeFactory
	{
		private TypeFactory() {}

		/// <summary>
		/// Loads the assembly by name (application folder or GAC) and creates the type through
		/// its public parameterless constructor.
		/// </summary>
		public static object CreateDotNetComponent(string assembly, string type)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(assembly, "assembly", "TypeFactory");
			return CreateInstance(Assembly.Load(assembly), type);
		}

		/// <summary>
		/// The codebase is a file or a folder, may be a tsPath:// URL and may be wrapped in square
		/// brackets (as AgentSerializer writes it). A folder is searched for "simple name.dll". An
		/// empty codebase loads by name.
		/// </summary>
		public static object CreateDotNetComponent(string assembly, string type, string codebase)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(assembly, "assembly", "TypeFactory");
			string path = codebase != null ? codebase.Trim() : string.Empty;
			if (path.StartsWith("[") && path.EndsWith("]"))
			{
				path = path.Substring(1, path.Length - 2).Trim();
			}
			if (path.Length == 0)
			{
				return CreateDotNetComponent(assembly, type);
			}

			path = PathRegistrar.ResolveUrl(path);
			if (Directory.Exists(path))
			{
				path = Path.Combine(path, new AssemblyName(assembly).Name + ".dll");
			}
			return CreateInstance(Assembly.LoadFrom(path), type);
		}

		private static object CreateInstance(Assembly assembly, string type)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(type, "type", "TypeFactory");
			return Activator.CreateInstance(assembly.GetType(type, true));
		}
	}
}
