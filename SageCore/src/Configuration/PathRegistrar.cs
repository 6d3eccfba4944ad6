using System;
using System.Collections;
using System.IO;
using System.Xml;

namespace Sage.Configuration
{
	/// <summary>
	/// Resolves tsPath://Name/rest URLs to folders. The names come from every *.tsPaths.xml file
	/// beside Sage.Core.dll (&lt;tsPaths&gt;&lt;Path Name="Shared" Folder="."/&gt;&lt;/tsPaths&gt;, a
	/// relative Folder taken from the file's folder), read once.
	/// </summary>
	public sealed class PathRegistrar
	{
		private const string Scheme = "tsPath://";
		private static Hashtable _paths;

		private PathRegistrar() {}

		/// <summary>
		/// tsPath://Name/rest becomes the folder registered as Name (any case) joined with rest;
		/// anything else is returned as given. An unregistered name throws DirectoryNotFoundException.
		/// </summary>
		public static string ResolveUrl(string url)
		{
			if (url == null || !url.StartsWith(Scheme, StringComparison.OrdinalIgnoreCase))
			{
				return url;
			}

			string rest = url.Substring(Scheme.Length);
			int slash = rest.IndexOfAny(new char[] { '/', '\\' });
			string name = slash < 0 ? rest : rest.Substring(0, slash);
			string tail = slash < 0 ? string.Empty : rest.Substring(slash + 1);

			string folder = (string)Paths[name];
			if (folder == null)
			{
				throw new DirectoryNotFoundException(string.Format("No folder is registered for {0}{1}.", Scheme, name));
			}
			if (tail.Length == 0)
			{
				return folder;
			}
			return Path.Combine(folder, tail.Replace('\\', '/').Replace('/', Path.DirectorySeparatorChar));
		}

		/// <summary>
		/// The tsPath:// URL of a path that lies in a registered folder (the deepest such folder),
		/// or the path as given when none holds it.
		/// </summary>
		public static string RegisteredPathFromUrl(string path)
		{
			if (path == null || path.Length == 0 || path.StartsWith(Scheme, StringComparison.OrdinalIgnoreCase))
			{
				return path;
			}

			string full = Path.GetFullPath(path).TrimEnd(Path.DirectorySeparatorChar);
			string bestName = null;
			string bestFolder = null;
			foreach (DictionaryEntry entry in Paths)
			{
				string folder = (string)entry.Value;
				bool holds = full == folder || full.StartsWith(folder + Path.DirectorySeparatorChar);
				if (holds && (bestFolder == null || folder.Length > bestFolder.Length
					|| (folder.Length == bestFolder.Length && string.CompareOrdinal((string)entry.Key, bestName) < 0)))
				{
					bestName = (string)entry.Key;
					bestFolder = folder;
				}
			}

			if (bestName == null)
			{
				return path;
			}
			string relative = full.Substring(bestFolder.Length).TrimStart(Path.DirectorySeparatorChar);
			return Scheme + bestName + (relative.Length > 0 ? "/" + relative.Replace(Path.DirectorySeparatorChar, '/') : string.Empty);
		}

		private static Hashtable Paths
		{
			get
			{
				lock (typeof(PathRegistrar))
				{
					if (_paths == null)
					{
						_paths = LoadPaths();
					}
					return _paths;
				}
			}
		}

		private static Hashtable LoadPaths()
		{
			Hashtable paths = new Hashtable(StringComparer.OrdinalIgnoreCase);
			string folder = Path.GetDirectoryName(typeof(PathRegistrar).Assembly.Location);
			foreach (string file in Directory.GetFiles(folder, "*.tsPaths.xml"))
			{
				XmlDocument doc = new XmlDocument();
				doc.XmlResolver = null;
				doc.Load(file);
				foreach (XmlElement entry in doc.SelectNodes("/tsPaths/Path"))
				{
					string target = Path.Combine(folder, entry.GetAttribute("Folder"));
					paths[entry.GetAttribute("Name")] = Path.GetFullPath(target).TrimEnd(Path.DirectorySeparatorChar);
				}
			}
			return paths;
		}
	}
}
