using System;
using System.Collections;
using System.IO;
using System.Security;
using System.Text;

namespace Sage.Data.File {

	/// <summary>
	/// Implementation of FileSpecification interface for file system files and their associated information.
	/// </summary>
	public class FileSystemName : IComparable, ICloneable {
		/// <summary>
		/// Both separator forms are kept because callers may pass either one, and SEPS trims and
		/// splits on both.
		/// </summary>
		static readonly string DIR_SEP = System.IO.Path.DirectorySeparatorChar.ToString();
        static readonly string ALT_DIR_SEP = DIR_SEP == "/" ? @"\" : "/";
        static readonly char[] SEPS = { '\\', '/' };
        /// <summary>
        /// This hashes ignoring case, like Compare and CompareTo, so names that differ only in case
        /// hash alike.
        /// </summary>
        static CaseInsensitiveHashCodeProvider s_hashCode = new CaseInsensitiveHashCodeProvider();

		/// <summary>
		/// After SplitPath, _fn holds only primary separators, _vol has no trailing separator, _dir
		/// ends with a separator, and _ext keeps its leading dot.
		/// </summary>
		private string _fn;
		private string _vol;
		private string _dir;
		private string _bn;
		private string _ext;

		#region public static methods

		/// <summary>
        /// Splits up a path into its component statistics, path only (no filename).
		/// </summary>
		/// <param name="path">Path to split in to segments</param>
		/// <param name="vol">Reference to return volume portion of path.</param>
		/// <param name="dir">Reference to return directory path portion of path.</param>
		/// <param name="bn">Reference to return basename (filename without extension) of path.</param>
		/// <param name="ext">Reference to to return extension of path.</param>
		/// <returns>Path normalized by SplitPath().</returns>
		public static string SplitPath(string path,
			ref string vol, ref string dir, ref string bn, ref string ext)
		{
			// Empty input clears every part and is returned as it came, so a null input also gives
			// null back.
			if ((path == null) || (path == string.Empty))
			{
				vol = dir = bn = ext = string.Empty;
				return path;
			}

			// save response in case anything goes wrong
			string saveVol = vol;
			// When FullName calls this, the ref arguments are the object's own fields, so these
			// copies let a failure restore them.
			string saveDir = dir;
			string saveBn = bn;
			string saveExt = ext;		
			string name = string.Empty;

			try
			{
				// convert every separator to the one of the name's form (SepOf)
				string sep = SepOf(path);
				string nFullName = InForm(path);
				
				// save copy of volume to get directory path
				string root = GetPathRoot(nFullName);
				// For "C:\dir\file.txt" the root "C:\" is trimmed to "C:", which lets the
				// directory below start with a separator.
				vol = root.TrimEnd(sep[0]);

				// remove volume from directory and fix separators
				bool isRoot = false;
				// This is null for a root such as "C:" and empty for a bare "file.txt".
				string packedPath = GetDirectoryName(nFullName);
				if (packedPath == null)
				{
					dir = sep;
					// This holds only when the whole name equals the volume, ignoring case. For
					// example, "C:" qualifies but "C:\" does not.
					isRoot = FileSystemName.Compare(vol, nFullName);
				}
				else if (packedPath == string.Empty)
					dir = packedPath;
				else
				{
					// The directory name begins with the root, so cutting vol.Length characters
					// leaves "\dir", which then becomes "\dir\".
					dir = packedPath.Substring(vol.Length);
					if (!dir.EndsWith(sep))
						dir = dir + sep;
				}

                if (root == "/") vol = sep; // a "/" path: its root is its volume, as "C:" is
                // Root volumes encode this way
                if (isRoot)
                {
                    bn = string.Empty;
                    ext = string.Empty;
                    name = nFullName;
                }
                else
                {
                    string fileName = nFullName.Substring(nFullName.LastIndexOfAny(SEPS) + 1);
                    bn = System.IO.Path.GetFileNameWithoutExtension(fileName);
                    ext = System.IO.Path.GetExtension(fileName);
                    name = nFullName;
                }
			}
			catch
			{
				// The System.IO.Path calls can throw on invalid characters. The parts are restored
				// and _fn is never assigned, so the object keeps its old name.
				vol = saveVol;
				dir = saveDir;
				bn = saveBn;
				ext = saveExt;
				throw;
			}

			return name;
		}

		/// <summary>
		/// Combines pieces of a path into a fully specified path.
		/// </summary>
		/// <param name="vol">Volume or drive letter.  Null for none.</param>
		/// <param name="dir">Directory path with volume removed. Null for none.</param>
		/// <param name="bn">Filename without extension.</param>
		/// <param name="ext">Filename extension.</param>
		/// <returns></returns>
		public static string MakePath(string vol, string dir, string bn, string ext)
		{
			// The capacity is only a starting size, and the builder grows past it.
			StringBuilder name = new StringBuilder(260);
			bool appendDirSep = false;
			bool appendExtSep = false;

			// if a volume is used, we add it
			if (vol != null && vol != string.Empty)
			{
				name.Append(vol);
				// A volume ending in ":" gets no separator, so "C:" plus "file.txt" stays
				// drive-relative as "C:file.txt".
				if (!vol.EndsWith(":") && !vol.EndsWith(DIR_SEP) && !vol.EndsWith(ALT_DIR_SEP))
					appendDirSep = true;
			}

			// if a directory path is used, we add it
			if (dir != null && dir != string.Empty)
			{
				if (appendDirSep &&
					!dir.StartsWith(DIR_SEP) && !dir.StartsWith(ALT_DIR_SEP))
					name.Append(DIR_SEP);
				appendDirSep = false;
				name.Append(vol == "/" ? dir.TrimStart(SEPS) : dir); // the "/" volume already gives the root
				if (!dir.EndsWith(DIR_SEP) && !dir.EndsWith(ALT_DIR_SEP))
					appendExtSep = true;
			}

			// If we didn't add a directory name but have a volume, we need a separator.
			if (appendDirSep)
			{
				name.Append(DIR_SEP);
				appendDirSep = false;
			}

			// Example: MakePath("C:", "\dir", "file", "txt") gives "C:\dir\file.txt".
			if (! String.IsNullOrEmpty(bn)) 
			{
				if (appendExtSep &&
					!bn.StartsWith(DIR_SEP) && !bn.StartsWith(ALT_DIR_SEP))
					name.Append(DIR_SEP);
				appendExtSep = false;
				name.Append(bn);
			}

            // If we have a base name but no ext and need a trailing slash on dir
            if (appendExtSep)
			{
				name.Append(DIR_SEP);
			    appendExtSep = false;
			}

			if (! String.IsNullOrEmpty(ext)) 
			{
				// Windows 32 doesn't care if we have a dot, but we'll lead with it anyway
				if (! ext.StartsWith("."))
					 name.Append(".");
				name.Append(ext);
			}
			
            // The output uses only the separator of its form, whatever form the inputs had.
			return InForm(name.ToString());
		}
		#endregion
		#region public non-virtual methods

		/// <summary>
		/// Blank constructor.
		/// </summary>
		public FileSystemName() { Clear(); }

		/// <summary>
		/// Clone 'copy' constructor.
		/// </summary>
		/// <returns>Copy of FileSystemName</returns>
		public FileSystemName Clone() { return (FileSystemName) this.MemberwiseClone(); }

		/// <summary>
		/// ICloneable copy constructor
		/// </summary>
		/// <returns>Copy of object</returns>
		object ICloneable.Clone() { return Clone(); }

        /// <summary>
        /// Construct given a full name.
        /// </summary>
        /// <param name="path">Full file path</param>
        public FileSystemName(string path) { Clear(); FullName = (path); }

		/// <summary>
        /// Constructs object from a directory path and a name with or without extension.
        /// </summary>
		/// <param name="path">Path to file or directory.</param>
		/// <param name="nameExt">Name and extension or name only.</param>
		public FileSystemName(string path, string nameExt) { Clear(); Path = path; BasenameExt = nameExt; }


		/// <summary>
        /// Clears all path elements in object.
		/// </summary>
		public void Clear() { _fn = _vol = _dir = _bn = _ext = string.Empty; }

		/// <summary>
        /// Returns whether name includes both a volume and a directory.
		/// </summary>
        public bool IsAbsolute { get { return HasVolume && HasDirectory; } }

		/// <summary>
        /// Returns whether name is a relative path (not absolute).
		/// </summary>
        public bool IsRelative { get { return !IsEmpty && !IsAbsolute; } }

		/// <summary>
        /// Returns whether a volume portion is included in the name.
		/// </summary>
        public bool HasVolume { get { return _vol != string.Empty; } }

		/// <summary>
        /// Returns whether directory portion is included in the name.
		/// </summary>
        public bool HasDirectory { get { return _dir != string.Empty; } }

        /// <summary>
        /// Returns boolean indicating whether a folder or root folder based on null base file name.
        /// </summary>
        public bool HasBaseName { get { return _bn != string.Empty; } }

        /// <summary>
        /// Returns boolean indicating whether has file location and extension.
        /// </summary>
        public bool HasExtension  { get { return _ext != string.Empty; } }

		/// <summary>
        /// Returns boolean indicating whether a folder or root folder based on backward trailing slash and null base file name.
		/// </summary>
        public bool IsFolder { get { return ((HasVolume || HasDirectory) && (!HasBaseName) && (!HasExtension)); } }

		/// <summary>
        /// Returns boolean indicating whether a volume.
		/// </summary>
        public bool IsVolume { get { return (HasVolume && IsFolder && Directory == SepOf(_fn) || IsEmpty); } }
        
		/// <summary>
        /// Returns boolean indicating whether is an empty string.
		/// </summary>
        public bool IsEmpty { get { return _fn == string.Empty; } }

		/// <summary>
		/// Ensures that file name specification uses full path, based on current execution context.
		/// </summary>
        public void EnsureAbsolute() { EnsureAbsolute(Environment.CurrentDirectory); }

		/// <summary>
		/// Ensures that file name specification uses full path, based on supplied base.
		/// </summary>
		/// <param name="basePath">Any form of file specification path.</param>
        public void EnsureAbsolute(string basePath)
        {
            if (IsRelative)
            {
                if (basePath == null)
                    EnsureAbsolute();
                else
                    Path = System.IO.Path.Combine(basePath, Path);
            }
        }
		/// <summary>
		/// Gets and sets the fully qualified name of the file or directory.
		/// </summary>
		public string FullName {
			// Every setter below rebuilds a full string and comes back through here, so _fn and
			// its parts are always re-derived together.
			set { _fn = SplitPath(value, ref _vol, ref _dir, ref _bn, ref _ext); }
			get { return _fn; }
		}

		/// <summary>
		/// Gets and sets path, excluding the base name and extension.
		/// </summary>
        public string Path {
            // The new value goes in as the volume argument, so the whole string is joined to the
            // current base name and extension and then split again.
            set { FullName = MakePath(value, null, _bn, _ext); }
            get { return MakePath(_vol, _dir, null, null); }
		}

		/// <summary>
		/// Gets and sets the base name with its extension.
		/// </summary>
        public string BasenameExt {
            // The extension is passed as null, and SplitPath then takes any extension off the
            // value.
            set { FullName = MakePath(_vol, _dir, value, null); }
            get { return MakePath(null, null, _bn, _ext); }
        }

		/// <summary>
		/// Gets and sets volume or drive letter of path.
		/// </summary>
		public string Volume {
			set { FullName = MakePath(value, _dir, _bn, _ext); }
			get { return _vol; }
		}

		/// <summary>
		/// Gets and sets directory of path without volume element.
		/// </summary>
        public string Directory {
            set { FullName = MakePath(_vol, value, _bn, _ext); }
            get { return _dir; }
        }

		/// <summary>
		/// Gets and sets filename without directory path or extension.
		/// </summary>
		public string Basename {
			set { FullName = MakePath(_vol, _dir, value, _ext); }
			get { return _bn; }
		}

		/// <summary>
		/// Gets and sets file extension or empty string if not set.
		/// </summary>
		public string Extension {
			set { FullName = MakePath(_vol, _dir, _bn, value); }
			get { return _ext; }
		}

		/// <summary>
		/// Gets and sets directory array, one entry per directory component.
		/// </summary>
        public string[] Directories {
            set
            {
                // Example: {"\", "a", "b"} combines to "\a\b\", which is the inverse of the
                // getter.
                string concatenatedDirectories = CombineDirectories(value);
                FullName = MakePath(_vol, concatenatedDirectories, _bn, _ext);

            }
            // Example: "\a\b\" splits to {"\", "a", "b"}.
            get { return SplitDirectories(_dir); }
        }

		/// <summary>
		/// Gets file name relative path, directory path plus basename.
		/// </summary>
		/// <param name="path">Path</param>
		public string RelativeNameTo(string path)
		{
            // if we are relative to the path, remove it, otherwise return empty
            if (path.Length > _fn.Length)
                return string.Empty;
            // The match is textual and ignores case. With _fn "C:\a\b\f.txt" and path "C:\a\", the
            // result is "b\f.txt".
            string testString = _fn.Substring(0, path.Length);
            if (FileSystemName.Compare(testString, path))
                return _fn.Substring(path.Length);
            else
                return string.Empty;
		}
		#endregion
		#region public static methods

		/// <summary>
		/// Creates a name for a directory.
		/// </summary>
		/// <param name="name">Directory path.</param>
		/// <returns>New directory name.</returns>
		public static FileSystemName CreateDirectoryName(string name)
		{
			// The cast picks the two-argument overload. The Path setter adds a trailing separator,
			// so "C:\a" becomes the folder "C:\a\".
			return new FileSystemName(name, (string) null);
		}

		/// <summary>
		/// Creates a name for a file.
		/// </summary>
		/// <param name="name">Full file path.</param>
		/// <returns>New file name.</returns>
		public static FileSystemName CreateFileName(string name)
		{
			return new FileSystemName(name);
		}

		/// <summary>
		/// Tests whether specification is immediate child of specified parent.
		/// </summary>
		/// <param name="parent">Parent file or folder specification</param>
		/// <param name="child">Child folder or specification</param>
		/// <returns>Boolean indicating whether specification is direct descendant of parent</returns>
		public static bool IsImmediateChild(FileSystemName parent, FileSystemName child)
		{
			// Volumes are checked only when either name is absolute, so two relative names are
			// compared on their directories alone.
			if (parent.IsAbsolute || child.IsAbsolute)
			{
				if (!Compare(parent.Volume, child.Volume))
					return false;
			}
			
			string[] parentDirs = parent.Directories;
			string[] childDirs = child.Directories;
			if (child.IsFolder)
			{
				// A folder child needs exactly one more component, as with "C:\a\" and "C:\a\b\".
				// A file child needs the same count, as with "C:\a\f.txt".
				if (childDirs.Length  - parentDirs.Length != 1)
					return false;
			}
			else if (parentDirs.Length != childDirs.Length)
				return false;

			for (int i =  0; i < parentDirs.Length; i++)
			{
				if (!Compare(parentDirs[i], childDirs[i]))
					return false;
			}
			return true;
		}

		/// <summary>
		/// Returns common base in path computation.
		/// </summary>
		/// <param name="n1">First directory specification path.</param>
		/// <param name="n2">Second directory specification path.</param>
		/// <returns>Common base directory if one exists or empty string.</returns>
		public static string CommonBase(FileSystemName n1, FileSystemName n2)
		{
			// we have no comon base path on different volumes
			if (n1.IsAbsolute || n2.IsAbsolute)
			{
				if (!Compare(n1.Volume, n2.Volume))
					return string.Empty;
			}

			string[] n1Dirs = n1.Directories;
			string[] n2Dirs = n2.Directories;
			int min = Math.Min(n1Dirs.Length, n2Dirs.Length);

			// see if all the bases used so far are the same
			for (int i = 0; i < min; i++)
			{
				// For "C:\a\b\" and "C:\a\c\", the first mismatch is at i = 2, which gives
				// "C:\a\".
				if (!Compare(n1Dirs[i], n2Dirs[i]))
					return CombineDirectories(n1.Volume, n1Dirs, 0, i);
			}

            // All shared directories match: the shallower path is the base
            return n1Dirs.Length <= min ? n1.Path : n2.Path;
		}
		#endregion
		#region public static utility methods

		/// <summary>
		/// Splits a directory path into component directories.
		/// </summary>
		/// <param name="dir">Directory path to split.</param>
		/// <returns>Array of string sub-directory components of directory.</returns>
		public static string[] SplitDirectories(string dir)
		{
			if ((dir == null) || (dir == string.Empty))
				return new string[0];

			// The trailing separator is trimmed first so no empty last entry appears. A lone "\"
			// gives {"\"}.
			string[] dirs = dir.TrimEnd(SEPS).Split(SEPS);
			if (dirs.Length > 0 && dirs[0] == string.Empty)
				dirs[0] = dir.Substring(0, 1); // << Prepend root if present
			return dirs;
		}

		/// <summary>
		/// Combine an array of directory components into a directory path.
		/// </summary>
		/// <param name="dirs">Array of directory components.</param>
		/// <returns>Directory representation of directory set.</returns>
		public static string CombineDirectories(params string[] dirs)
		{
			if (dirs == null)
				return string.Empty;

			return CombineDirectories(null, dirs, 0, dirs.Length);
		}

		/// <summary>
		/// Combine an array of directory components into a directory path.
        /// One backslash separator is used to separate each unless the current component ends with backslash already.
        /// An empty directory component also gets a separator appended.
		/// </summary>
		/// <param name="path">First path base to combine above directory specification.</param>
		/// <param name="dirs">Array of directory components.</param>
		/// <param name="startIndex">Zero based integer start index in array</param>
		/// <param name="count">Index after the last string to append</param>
		/// <returns>Directory combined from base path and components.</returns>
		public static string CombineDirectories(string path,
			string[] dirs, int startIndex, int count)
		{
			StringBuilder name = new StringBuilder();

			// append our directories
			if (dirs != null)
			{
				// count is an end index, not a length.
				for (int i = startIndex; i < count; i++)
				{
					name.Append(dirs[i]);
                    // An entry that already ends in a separator is not doubled, and an empty entry
                    // still adds one.
                    if (dirs[i] == string.Empty || (!dirs[i].EndsWith(DIR_SEP) && !dirs[i].EndsWith(ALT_DIR_SEP)))
						name.Append(System.IO.Path.DirectorySeparatorChar);
				}
			}
		
			// prefix the base path, joined by a single separator
			if (path != null)
			{
				string pathName = name.ToString();
                if (pathName.IndexOfAny(SEPS) != 0)
                    name.Insert(0, DIR_SEP);
				// The base loses its trailing separators so the join uses exactly one. For
				// example, "C:\" with {"a"} gives "C:\a\".
				path = path.TrimEnd(SEPS);
				name.Insert(0, path);
			}
			return InForm(name.ToString());
		}

		/// <summary>
		/// Appends a range of records from one path to a concatinated set of relative paths to return absolute path,
		/// eliminating duplicate terminal branches from aDirs.
		/// </summary>
        /// <remarks>
        /// Picture if you used &lt;checkin dir="bar"&gt; &lt;treepath dir="foo/bar/bat"&gt;?
        /// You need to eliminate the duplicate node 'bar' in order to splice the trees together.
        /// </remarks>
		/// <param name="aBasePath">Initial path to build ending trees off of.</param>
		/// <param name="aDirs">Directories to splice starting branch tail to bDirs for combined tree.</param>
		/// <param name="aStartIndex">First directory component to use from 'aDirs'</param>
		/// <param name="aCount">Index after last directory component to use in 'aDirs'</param>
		/// <param name="bDirs">Directories to splice on to distal end of 'aDirs'</param>
		/// <param name="bStartIndex">First directory component to use from 'bDirs'</param>
		/// <param name="bCount">Index after last directory component to use in 'bDirs'</param>
		/// <returns>Path of spliced trees (directories only)</returns>
        public static string SpliceDirectories(string aBasePath, 
			string[] aDirs, int aStartIndex, int aCount, string[] bDirs,
			int bStartIndex, int bCount)
		{
			// make our volume component
			string comboPath = CombineDirectories(aBasePath, aDirs, aStartIndex, aCount);

			// Join our final component on to our produced base+tree
			string comboDirs = CombineDirectories(null, bDirs, bStartIndex, bCount);
            // If comboDirs starts with a separator, Path.Combine returns comboDirs alone.
            return System.IO.Path.Combine(comboPath, comboDirs);
		}

		/// <summary>
		/// The separator a name is written with: "\" for the Windows forms (a drive letter, a UNC
		/// share or any "\" not after a leading "/"), which parse alike on every platform, else the
		/// platform's own, so "/tmp/file.txt" and "notes/*.txt" keep their "/".
		/// </summary>
		static string SepOf(string path)
		{
			if (path.StartsWith("/") || path.IndexOf('\\') < 0 && (path.Length < 2 || path[1] != ':'))
				return DIR_SEP;
			return @"\";
		}

		/// <summary>
		/// The name with every separator in the form SepOf gives it.
		/// </summary>
		static string InForm(string path)
		{
			char sep = SepOf(path)[0];
			return path.Replace(sep == '/' ? '\\' : '/', sep);
		}

		/// <summary>
		/// The root of a name in its form: "c:\" or "c:", "\\machine\share\", a leading separator,
		/// or empty for a relative name.
		/// </summary>
		static string GetPathRoot(string path)
		{
			if (path.Length > 1 && path[1] == ':')
				return path.Substring(0, path.Length > 2 && path.IndexOfAny(SEPS, 2, 1) == 2 ? 3 : 2);
			if (path.StartsWith(@"\\"))
			{
				int share = path.IndexOf('\\', 2);
				int end = share < 0 ? -1 : path.IndexOf('\\', share + 1);
				return end < 0 ? path : path.Substring(0, end + 1);
			}
			return path.IndexOfAny(SEPS) == 0 ? path.Substring(0, 1) : string.Empty;
		}

		/// <summary>
		/// The name up to its last separator, the root kept whole; null when the name is a root.
		/// </summary>
		static string GetDirectoryName(string path)
		{
			string root = GetPathRoot(path);
			if (path.Length <= root.Length)
				return null;
			int last = path.LastIndexOfAny(SEPS);
			return last < root.Length ? root : path.Substring(0, last);
		}
		#endregion
		#region IComparable members

		/// <summary>
		/// Comparable.CompareTo() interface used for sorting.
		/// </summary>
		/// <param name="obj">Object to compare against</param>
		/// <returns>Integer indicating comparison matches (1, 0, -1).</returns>
		public int CompareTo(object obj)
		{
			// Null sorts first, a string is compared with the full name, and any other type
			// reports -1.
			if (obj == null)
				return 1;
			else if (obj is FileSystemName)
				return string.Compare(_fn, ((FileSystemName) obj)._fn, true);
			else if (obj is string)
				return string.Compare(_fn, (string) obj, true);
			else
				return -1;
		}

		/// <summary>
		/// Implements HashTable class equals method to determine whether names are equal.
		/// </summary>
		/// <param name="obj">Object to compare (cast)</param>
		/// <returns>Boolean indicating whether supplied object is equal to current object.</returns>
		public override bool Equals(object obj)
		{
			// Equality follows CompareTo, so it ignores case and also accepts a plain string.
			return (CompareTo(obj) == 0);
		}

        /// <summary>
        /// Computes case insensitive hashcode of name.
        /// </summary>
        /// <returns>Hashcode of object.</returns>
        public override int GetHashCode()
        {
            // The hash depends on _fn, so changing any part of a name used as a hash key changes
            // its hash.
            return s_hashCode.GetHashCode(_fn);
        }
		#endregion
		#region Operator logic

		/// <summary>
		/// Overloaded boolean ==  operator for name objects.
		/// </summary>
		/// <param name="f1">First object to compare</param>
		/// <param name="f2">Second object to compare</param>
		/// <returns>Boolean indicating if both FileSystemName objects are comparable</returns>
		public static bool operator == (FileSystemName f1, FileSystemName f2)
		{
			if ((object) f1 == null)
				return (object) f2 == null;
			return (f1.CompareTo(f2) == 0);
		}
		
		/// <summary>
		/// Overloaded boolean !=  operator for name objects.
		/// </summary>
		/// <param name="f1">First object to compare</param>
		/// <param name="f2">Second object to compare</param>
		/// <returns>Boolean indicating if both FileSystemName objects are not comparable</returns>
		public static bool operator != (FileSystemName f1, FileSystemName f2)
		{
			if ((object) f1 == null)
				return (object) f2 != null;
			return (f1.CompareTo(f2) != 0);
		}

		/// <summary>
		/// Overloaded less than operator for sorting.
		/// </summary>
		/// <param name="f1">First name to compare</param>
		/// <param name="f2">Second name to compare</param>
		/// <returns>Boolean indicating whether arg1 is less than arg2.</returns>
		public static bool operator < (FileSystemName f1, FileSystemName f2)
		{
			if ((object) f1 == null)
				return false;
			return (f1.CompareTo(f2) < 0);
		}

		/// <summary>
		/// Overloaded greater than operator for sorting.
		/// </summary>
		/// <param name="f1">First name to compare</param>
		/// <param name="f2">Second name to compare</param>
		/// <returns>Boolean indicating whether arg1 is greater than arg2.</returns>
		public static bool operator > (FileSystemName f1, FileSystemName f2)
		{
			if ((object) f1 == null)
				return false;
			return (f1.CompareTo(f2) > 0);
		}

		/// <summary>
		/// CompareName provides case-insensitive NTFS filename sensitivity.
		/// </summary>
		/// <param name="name1">First name to compare</param>
		/// <param name="name2">Second name to compare</param>
		/// <returns>True if names would be the same under the NTFS/FAT filesystem equivalent</returns>
		public static bool Compare(string name1, string name2)
		{
			// This uses the current culture and ignores case, and two null names compare equal.
			return string.Compare(name1, name2, true) == 0;
		}

		#endregion
	}
}
