/*
 * Collects directory-and-pattern specifications, each with an optional tag, and Scan lists the
 * matching files of all of them, passing each file through the optional filter. Directory listings
 * can be kept in a static cache that every instance shares, keyed on path and pattern. The cache
 * is counted, so nested UseScannerCache calls keep it until the same number of ClearScannerCache
 * calls brings the count back to zero.
 */
using System;
using System.Collections;
using System.IO;
using System.Security;

namespace Sage.Data.CRE.Transactional
{
	public class FileScanner
	{
		////////////////////////////////////////////
		//
		// FileSpec Struct
		//
		private struct FileSpec
		{
			public string Path;
			public string Spec;
			public object[] Tag;

			public FileSpec(string path, string spec, object[] tag)
			{
				Path = path;
				Spec = spec;
				Tag = tag;
			} 
		}

		ArrayList _fileSpecs;
		IFileScannerFilter _filter = null;

		// file information cache, hashtable of string[]
		static Hashtable _fileInfoCache = new Hashtable();
		// cache enable tracking
		static int _useCache = 0;

		public FileScanner()
		{
			_fileSpecs = new ArrayList();
		}

		/// <summary>
		/// Enables the use of the scanner cache. Use with ClearScannerCache.
		/// </summary>
		public static void UseScannerCache() 
		{ 
			_useCache++; 
		}

		/// <summary>
		/// Clears the scanner cache. Use in conjunction with UseScannerCache.
		/// </summary>
		public static void ClearScannerCache() 
		{ 
			_useCache--; 
			if (_useCache == 0) _fileInfoCache.Clear(); 
		}

		public IFileScannerFilter Filter
		{
			get { return _filter; }
			set { _filter = value; }
		}

		public void AddSpecification(string path, string spec)
		{
			this.AddSpecification(path, spec, null);
		}

		public void AddSpecification(string path, string spec, object[] tag)
		{
			// A specification with an empty path is dropped without notice.
			if (path.Length > 0)
			{
				FileSpec fs = new FileSpec(path, spec, tag);
				_fileSpecs.Add(fs);
			}
		}

		internal FileScanInfo[] Scan()
		{
			ArrayList al = new ArrayList();

			foreach (FileSpec spec in _fileSpecs) 
			{
				// A missing or unreadable directory skips only this specification, and the scan
				// goes on.
				try
				{
					// Upper-casing lets the same path and pattern written in different case share
					// one cache entry.
					string cachekey = string.Format("{0}|{1}", spec.Path, spec.Spec).ToUpper();
					string[] strings;
					if ((_useCache > 0) && (_fileInfoCache.Contains(cachekey)))
					{
						strings = (string[])_fileInfoCache[cachekey];
					}
					else
					{
						strings = Directory.GetFiles(spec.Path, spec.Spec);
						if (_useCache > 0) _fileInfoCache.Add(cachekey, strings);
					}
					foreach (string file in strings) 
					{
						string ext = Path.GetExtension(spec.Spec);
						// In Directory.GetFiles a pattern such as "*.dat" also matches longer
						// extensions, so when the pattern's extension has three letters, only
						// files with a three-letter extension are kept.
						if ((ext == null) || (ext.Length != 4) || (Path.GetExtension(file).Length == 4))
						{
							bool usethis = true;
							if (_filter != null)
							{
								try
								{
									usethis = _filter.UseThisFile(file);
								}
								catch (Exception)
								{
									// A filter that throws excludes only that file.
									usethis = false;
								}
							}
							if (usethis) al.Add(new FileScanInfo(file, spec.Tag));
						}
					}
				}
				catch (IOException)
				{
				}
				catch (SecurityException)
				{
				}
			}

			return (FileScanInfo[])al.ToArray(typeof(FileScanInfo));
		}
	}
}
