using System;
using System.Collections;
using System.IO;
using System.Xml;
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

		private readonly TypeReader _reader;

		/// <summary>
		/// A factory for the type the reader describes.
		/// </summary>
		public TypeFactory(TypeReader reader)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonNullReference(reader, "reader", "TypeFactory");
			_reader = reader;
		}

		/// <summary>
		/// "remote" activation gives a remoting proxy of the type for the object at the URL; any
		/// other makes a new instance from the assembly and codebase.
		/// </summary>
		public object GetObject()
		{
			if (_reader.Activation == "remote")
			{
				return Activator.GetObject(Type.GetType(_reader.Type + ", " + _reader.Assembly, true), _reader.Url);
			}
			return CreateDotNetComponent(_reader.Assembly, _reader.Type, _reader.Codebase);
		}

		/// <summary>
		/// A new instance through the constructor (public or not) that takes args; the assembly is
		/// the file of that name (extension included) in the codebase folder, which may be a
		/// tsPath:// URL.
		/// </summary>
		public object GetObject(object[] args)
		{
			string file = Path.Combine(PathRegistrar.ResolveUrl(_reader.Codebase), _reader.Assembly);
			Type type = Assembly.LoadFrom(file).GetType(_reader.Type, true);
			return Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, args, null);
		}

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

	/// <summary>
	/// Describes how a TypeFactory makes its object: type, assembly, codebase, URL of a remote
	/// object and activation ("remote" or local).
	/// </summary>
	public class TypeReader
	{
		private readonly string _type;
		private readonly string _assembly;
		private readonly string _codebase;
		private readonly string _url;
		private readonly string _activation;

		/// <summary>
		/// A type of an assembly file (name with extension) in a folder, made locally.
		/// </summary>
		public TypeReader(string type, string assembly, string codebase) : this(type, assembly, codebase, null, null)
		{
		}

		public TypeReader(string type, string assembly, string codebase, string url, string activation)
		{
			_type = type;
			_assembly = assembly;
			_codebase = codebase;
			_url = url;
			_activation = activation;
		}

		public string Type { get { return _type; } }
		public string Assembly { get { return _assembly; } }
		public string Codebase { get { return _codebase; } }
		public string Url { get { return _url; } }
		public string Activation { get { return _activation; } }
	}

	/// <summary>
	/// Reads a type registry file: &lt;TypeRegistry&gt;&lt;TypeFactory Key="k" Type="t" Assembly="a"
	/// Codebase="" Url="" Activation="remote"/&gt;&lt;/TypeRegistry&gt;, one TypeFactory per key.
	/// </summary>
	public class TypeFactoryReader
	{
		private readonly Hashtable _factories = new Hashtable();

		public TypeFactoryReader(string file)
		{
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.Load(file);
			foreach (XmlElement entry in doc.SelectNodes("/TypeRegistry/TypeFactory"))
			{
				_factories.Add(entry.GetAttribute("Key"), new TypeFactory(new TypeReader(entry.GetAttribute("Type"),
					entry.GetAttribute("Assembly"), entry.GetAttribute("Codebase"), entry.GetAttribute("Url"), entry.GetAttribute("Activation"))));
			}
		}

		/// <summary>
		/// The factories by key.
		/// </summary>
		public Hashtable TypeFactoriesByTypeLookup
		{
			get { return _factories; }
		}
	}
}
