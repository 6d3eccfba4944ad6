/*
 * Finds files and directories on disk that match an include pattern and no exclude pattern, and
 * records them in a FileSet. Execute first runs SearchTransform over the include set to get search
 * roots flagged SEARCH and, where needed, RECURSE, and ScanFilter turns every non-virtual include
 * and exclude name into an anchored, case-insensitive regex. ScannerProcess then walks the search
 * roots, gathers the directories to list, and tests each file and directory path against the
 * filter, adding matches to the result and raising Progress events that the scanner raises again.
 * Patterns can be loaded from and saved to a fileset XML element.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Collections;
using System.Text.RegularExpressions;

namespace Sage.Data.File
{
  public class FileSystemScanner
  {
    /// <summary>
    /// Turns the include pattern tree into search roots: for a wildcard or leaf entry it adds the
    /// name of context.ParentNode() to a new FileSet with SEARCH set, and sets RECURSE when a whole
    /// subtree must be listed.
    /// </summary>
    private class SearchTransform : IFileTreeVisitor
    {
      private FileSet Result = new FileSet();

      static private string StarStar = "**";
      static private char[] StarQuest = new char[] { '*', '?' };

      public static FileSet Execute(FileSet input)
      {
        SearchTransform t = new SearchTransform();
        input.Walk(t);
        return t.Result;
      }

      #region IFileTreeVisitor Members

      /// <summary>
      /// Returning false for the volume with the empty ID skips the relative volume, so patterns
      /// that are not rooted add no search roots here; they still reach ScanFilter, which prefixes
      /// them with ** so they can match under any root that is scanned.
      /// </summary>
      public bool VisitVolume_Begin(FileContext context)
      {
        return context.Volume.ID != string.Empty;
      }

      public void VisitVolume_End(FileContext context)
      {
      }

      public bool VisitDirectory_Begin(FileContext context)
      {
        DirectoryNode dir = context.Directory;
        string basename = dir.ID;
        // A ** segment stands for any depth, so the parent is searched recursively and the walk
        // goes no deeper into this branch of the pattern tree.
        if (basename.IndexOf(StarStar) != -1)
        {
          FileSystemName dirName = context.ParentNode().Name;
          IFileSystemNode resultNode = Result.Add(dirName);
          resultNode.Attributes["SEARCH"] = true;
          resultNode.Attributes["RECURSE"] = true;
          return false;
        }

        if (basename.IndexOfAny(StarQuest) != -1)
        {
          FileSystemName dirName = context.ParentNode().Name;
          IFileSystemNode resultNode = Result.Add(dirName);
          resultNode.Attributes["SEARCH"] = true;
          if (dir.Count != 0)
          {
            resultNode.Attributes["RECURSE"] = true;
            return false;
          }

          return true;
        }

        // A plain directory with no children is a leaf of the pattern tree, so its parent is
        // listed without recursion; plain directories with children are simply descended.
        if (dir.Count == 0)
        {
          FileSystemName dirName = context.ParentNode().Name;
          IFileSystemNode resultNode = Result.Add(dirName);
          resultNode.Attributes["SEARCH"] = true;
          return true;
        }

        return true;
      }

      public void VisitDirectory_End(FileContext context)
      {
      }

      /// <summary>
      /// Data files are not entered, so names below them produce no search roots.
      /// </summary>
      public bool VisitDataFile_Begin(FileContext context)
      {
        return false;
      }

      public void VisitDataFile_End(FileContext context)
      {
      }

      /// <summary>
      /// Each file pattern makes the name of context.ParentNode() a search root; a ** in the file
      /// name, for example **.cs, asks for the whole subtree.
      /// </summary>
      public void VisitFile(FileContext context)
      {
        FileSystemName dirName = context.ParentNode().Name;
        IFileSystemNode resultNode = Result.Add(dirName);
        resultNode.Attributes["SEARCH"] = true;
        if (context.File.ID.IndexOf(StarStar) != -1)
        {
          resultNode.Attributes["RECURSE"] = true;
          return;
        }

        // An existing RECURSE value is left alone, so a true value set by an earlier ** pattern on
        // the same result node is not reset to false.
        if (!resultNode.Attributes.ContainsKey("RECURSE"))
        {
          resultNode.Attributes["RECURSE"] = false;
        }
      }
      #endregion
    }

    /// <summary>
    /// Decides whether a full path is wanted: it passes when at least one include regex matches it
    /// and no exclude regex does, and with no include patterns nothing passes.
    /// </summary>
    private class ScanFilter
    {
      private Regex[] _include;
      private Regex[] _exclude;

      public ScanFilter(FileSet include, FileSet exclude)
      {
        _include = ParseFilters(include);
        _exclude = ParseFilters(exclude);
      }

      public bool DoMatch(string path)
      {
        bool result = false;
        foreach (Regex re in _include)
        {
          if (re.IsMatch(path))
          {
            result = true;
            break;
          }
        }

        if (result)
        {
          foreach (Regex re in _exclude)
          {
            if (re.IsMatch(path))
            {
              result = false;
              break;
            }
          }
        }

        return result;
      }

      private static Regex[] ParseFilters(FileSet input)
      {
        // MatchAll also visits nodes below data files, so their names become filters too, as long
        // as Match.NonVirtual selects them.
        IFileSystemNode[] nodes = input.MatchAll(Match.NonVirtual);
        Regex[] results = new Regex[nodes.Length];
        for (int i = 0; i < results.Length; i++)
        {
          results[i] = ParseFilter(nodes[i].Name.FullName);
        }

        return results;
      }

      private static Regex ParseFilter(string filter)
      {
        string path = filter;
        // A relative filter such as *.cs becomes **\*.cs, which lets it match at any depth under
        // any root.
        if (!Path.IsPathRooted(filter) && !filter.StartsWith("**"))
        {
          // This makes **/FILENAME.EXT filters work!
          path = Path.Combine("**", filter);
        }

        // Bringing both separator characters to one form lets a single set of separator rules
        // below handle filters written with either.
        string target = path.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar);
        // Transform simple wildchar expressions
        StringBuilder pattern = new StringBuilder(Regex.Escape(target));
        // sep is the separator as it looks in the escaped pattern: a backslash becomes two
        // characters, and any other separator stays as it is.
        string sep = Path.DirectorySeparatorChar.ToString().Replace(@"\", @"\\");
        // Each escaped ** is swapped for tempSS first, so the single-star rules cannot consume
        // either of its stars; tempSS becomes .* at the end.
        string tempSS = "<<<ss>>>";
        // Handle '$' in back of replacmenet
        pattern.Replace(@"\*\*", tempSS);
        // remove \*
        pattern.Replace(string.Format(@"{0}\*", sep), string.Format(@"{0}[^{0}]+", sep), Math.Max(0, pattern.Length - 5), Math.Min(5, pattern.Length));
        // remove <<ss>>
        pattern.Replace(string.Format(@"{0}{1}", sep, tempSS), string.Format(@"{0}.+", sep), Math.Max(0, pattern.Length - 10), Math.Min(10, pattern.Length));
        // The ranged replacements above change only the last 5 and 10 characters: a trailing
        // separator-star needs one or more non-separator characters, and a trailing separator-**
        // needs a separator followed by at least one character. Every other * matches any run of
        // non-separator characters, including an empty one.
        pattern.Replace(@"\*", string.Format(@"[^{0}]*", sep));
        // A ? matches at most one non-separator character.
        pattern.Replace(@"\?", string.Format(@"[^{0}]?", sep));
        pattern.Replace(tempSS, ".*");
        // Start/End anchors
        pattern.Insert(0, "^");
        // Anchoring makes the whole path match. With backslash separators, *.cs ends as
        // ^.*\\[^\\]*\.cs$, which accepts any path whose last segment ends in .cs.
        pattern.Append("$");
        RegexOptions options = RegexOptions.IgnoreCase;
        // Case is ignored, and Singleline lets . also match newline characters.
        options |= RegexOptions.Singleline;
        return new Regex(pattern.ToString(), options);
      }
    }

    /// <summary>
    /// Walks the search roots from SearchTransform and collects the directories to scan, then tests
    /// every collected path against the filter and adds matches to the result. Progress uses a 0 to
    /// 10000 scale: the first 2000 cover gathering directories and the rest cover matching.
    /// </summary>
    private class ScannerProcess : IFileTreeVisitor
    {
      private ScanFilter _filter;
      private FileSet _result;

      private int _itemsScanned = 0;
      private int _itemsMatched = 0;
      private int _itemsPerUpdate = 0;
      private int _totalItems = 0;
      private int _totalDirs = 0;
      private int _lastUpdate = 0;
      private string _currentScanDir = string.Empty;
      private ProgressEventArgs _progress;

      /// <summary>
      /// Holds the directories whose files are listed and tested; each directory's own path is
      /// tested as well.
      /// </summary>
      private ArrayList _dirs;
      /// <summary>
      /// Holds the immediate subdirectories of non-recursive roots; only their own paths are
      /// tested.
      /// </summary>
      private ArrayList _subdirs;

      public event ProgressHandler Progress;

      private const string DirFormat = "gathered {0} directories.";
      /// <summary>
      /// Estimated number of items per directory in the progress total; each directory's estimate
      /// is replaced by its real file count once that directory is listed.
      /// </summary>
      private const int SubDirEstimate = 30;
      private const string MatchFormat = "scanned {0} items " +
                                         "of an estimated {1} items " +
                                         "with {2} items matched.\n" +
                                         "Scanning directory {3}";

      public ScannerProcess(ScanFilter filter, FileSet result)
      {
        _filter = filter;
        // With a null result, a fresh FileSet is returned; otherwise matches are added to the
        // caller's set.
        if (result == null)
        {
          _result = new FileSet();
        }
        else
        {
          _result = result;
        }
        _progress = new ProgressEventArgs();
        _dirs = new ArrayList(5000); // big number to help ensure one allocation
        _subdirs = new ArrayList();
      }

      /// <summary>
      /// Resets counters and lists so one instance can run again, walks the roots to gather
      /// directories, then scans them; _totalDirs starts as a guess of 1000 for the directory
      /// phase.
      /// </summary>
      public FileSet Execute(FileSet input)
      {
        _itemsScanned = 0;
        _itemsMatched = 0;
        _totalItems = 0;
        _totalDirs = 1000;
        _lastUpdate = 0;
        _currentScanDir = string.Empty;
        _dirs.Clear();
        _subdirs.Clear();

        input.Walk(this);
        Scan();
        return _result;
      }

      #region IFileTreeVisitor implementation
      public bool VisitVolume_Begin(FileContext context)
      {
        VolumeNode vol = context.Volume;
        // A volume flagged SEARCH is gathered from its path, and the walk still enters its
        // children, which may carry their own SEARCH flags.
        if (vol.FlagAttribute("SEARCH"))
        {
          bool recurse = vol.FlagAttribute("RECURSE");
          GatherDirs(vol.Name.Path, recurse);
        }
        return true;
      }

      public void VisitVolume_End(FileContext context)
      {
      }

      public bool VisitDirectory_Begin(FileContext context)
      {
        DirectoryNode dir = context.Directory;
        if (dir.FlagAttribute("SEARCH"))
        {
          bool recurse = dir.FlagAttribute("RECURSE");
          GatherDirs(dir.Name.Path, recurse);
          // After a recursive gather the subtree is already in _dirs, so returning false stops the
          // walk below it; non-recursive roots are descended so that nested roots are still found.
          return !recurse;
        }
        return true;
      }

      public void VisitDirectory_End(FileContext context)
      {
      }

      public bool VisitDataFile_Begin(FileContext context)
      {
        return true;
      }

      public void VisitDataFile_End(FileContext context)
      {
      }

      public void VisitFile(FileContext context)
      {
      }
      #endregion

      /// <summary>
      /// Adds dir to _dirs, then either adds every directory below it to _dirs or only its
      /// immediate subdirectories to _subdirs.
      /// </summary>
      private void GatherDirs(string dir, bool recurse)
      {
        _dirs.Add(dir);
        OnDirProgress();
        if (recurse)
        {
          RecurseDir(dir);
        }
        else
        {
          _subdirs.AddRange(GetSubDirs(dir));
        }
      }

      private void OnDirProgress()
      {
        if (Progress != null)
        {
          int numdirs = _dirs.Count;
          if (numdirs >= _totalDirs)
          {
            // The directory total is a guess that doubles each time the count reaches it; for
            // example, 1500 directories after the total has grown from 1000 to 2000 give position
            // 2000 * 1500 / 2000 = 1500.
            _totalDirs *= 2; // estimate more dirs...
          }
          string msg = string.Format(DirFormat, numdirs);
          int pos = (int)((2000.0d * numdirs) / _totalDirs);
          _progress.Update(msg, 0, 10000, pos);
          Progress(this, _progress);
        }
      }

      /// <summary>
      /// Directories that cannot be read or no longer exist count as having no subdirectories, so
      /// one such directory does not stop the scan.
      /// </summary>
      private string[] GetSubDirs(string dir)
      {
        try
        {
          return Directory.GetDirectories(dir);
        }
        catch (UnauthorizedAccessException)
        {
          // Eat this exception :-()
        }
        catch (DirectoryNotFoundException)
        {
          // Eat this exception, too :-()
          // hitting some symlinks in winscp testing
        }
        return new string[0];
      }

      /// <summary>
      /// Adds each level's subdirectories to _dirs before descending into them one by one,
      /// depth-first.
      /// </summary>
      private void RecurseDir(string dir)
      {
        string[] subdirs = this.GetSubDirs(dir);
        _dirs.AddRange(subdirs);
        OnDirProgress();
        foreach (string subdir in subdirs)
        {
          RecurseDir(subdir);
        }
      }

      private void Scan()
      {
        // The starting estimate counts each gathered directory, each subdirectory and
        // SubDirEstimate files per directory; for example, 10 directories and no subdirectories
        // give 10 + 0 + 300 = 310.
        _totalItems += _dirs.Count + _subdirs.Count + (_dirs.Count * SubDirEstimate);
        // Fixed from the first estimate with integer division, so under 1000 estimated items it is
        // 0 and every item triggers a report.
        _itemsPerUpdate = _totalItems / 1000;
        foreach (string dir in _dirs)
        {
          _currentScanDir = dir;
          string[] files = this.GetFiles(dir);
          // Swaps this directory's estimate for its real file count; after the last directory the
          // total equals the number of items scanned, for example 310 - 26 = 284 after a directory
          // with 4 files.
          _totalItems += files.Length - SubDirEstimate;
          foreach (string file in files)
          {
            _itemsScanned++;
            if (_filter.DoMatch(file))
            {
              _itemsMatched++;
              _result.Add(FileSystemName.CreateFileName(file));
            }

            OnMatchProgress();
          }

          // The directory counts as one scanned item and, if it matches, is added as a directory
          // name.
          ++_itemsScanned;
          if (_filter.DoMatch(dir))
          {
            ++_itemsMatched;
            _result.Add(FileSystemName.CreateDirectoryName(dir));
          }

          OnMatchProgress();
        }

        // Subdirectories of non-recursive roots are tested only by name; their contents are never
        // listed.
        foreach (string subdir in _subdirs)
        {
          ++_itemsScanned;
          if (_filter.DoMatch(subdir))
          {
            ++_itemsMatched;
            _result.Add(FileSystemName.CreateDirectoryName(subdir));
          }

          OnMatchProgress();
        }
      }

      private void OnMatchProgress()
      {
        if (Progress != null)
        {
          // Reports once more than _itemsPerUpdate items have passed since the last report, or
          // once the count reaches the current total.
          if ((_itemsScanned - _lastUpdate > _itemsPerUpdate)
                  || (_itemsScanned >= _totalItems))
          {
            _lastUpdate = _itemsScanned;
            string msg = string.Format(MatchFormat,
                                       _itemsScanned,
                                       _totalItems,
                                       _itemsMatched,
                                       _currentScanDir);
            // The match phase fills positions 2000 to 10000; for example, 142 of 284 items gives
            // 2000 + 4000 = 6000.
            int pos = (int)((8000.0d * _itemsScanned) / _totalItems) + 2000;
            _progress.Update(msg, 0, 10000, pos);
            Progress(this, _progress);
          }
        }
      }

      /// <summary>
      /// As in GetSubDirs, a directory that cannot be read or no longer exists yields no files
      /// instead of an exception.
      /// </summary>
      private string[] GetFiles(string dir)
      {
        try
        {
          return Directory.GetFiles(dir);
        }
        catch (UnauthorizedAccessException)
        {
          // Eat this exception :-()
        }
        catch (DirectoryNotFoundException)
        {
          // Eat this exception, too, apparently the dir
          // comes from a symlink on some OS's.
        }

        return new string[0];
      }
    }

    /// <summary>
    /// Include is the source of both the search roots and the include filters, while Exclude only
    /// feeds the filter.
    /// </summary>
    private FileSet _include;
    private FileSet _exclude;

    private const string FileSetXPath = "//fileset";

    public FileSystemScanner() : this(null, null) {}
    public FileSystemScanner(string[] include) : this(include, null) {}

    public FileSystemScanner(string[] include, string[] exclude)
    {
      _include = new FileSet();
      if (include != null)
      {
        _include.AddRange(include);
      }

      _exclude = new FileSet();
      if (exclude != null)
      {
        _exclude.AddRange(exclude);
      }
    }

    public FileSet Include
    {
      get
      {
        return _include;
      }
    }

    public FileSet Exclude
    {
      get
      {
        return _exclude;
      }
    }

    public void Clear()
    {
      _include.Clear();
      _exclude.Clear();
    }

    public void ToXml(XmlTextWriter tw)
    {
      tw.WriteStartElement("fileset");

      // Only non-virtual nodes are written, each as its full name, and Match does not enter data
      // files, so names inside them are left out. basedir is not written, so includes that were
      // loaded against a basedir are saved already absolute.
      IFileSystemNode[] incs = _include.Match(Match.NonVirtual);
      foreach (IFileSystemNode node in incs)
      {
        tw.WriteStartElement("includes");
        tw.WriteAttributeString("name", node.Name.FullName);
        tw.WriteEndElement();
      }

      IFileSystemNode[] excs = _exclude.Match(Match.NonVirtual);
      foreach (IFileSystemNode node in excs)
      {
        tw.WriteStartElement("excludes");
        tw.WriteAttributeString("name", node.Name.FullName);
        tw.WriteEndElement();
      }

      tw.WriteEndElement();
    }

    public string Xml
    {
      get
      {
        System.IO.StringWriter sw = new System.IO.StringWriter();
        System.Xml.XmlTextWriter tw = new System.Xml.XmlTextWriter(sw);
        tw.Formatting = System.Xml.Formatting.Indented;
        this.ToXml(tw);
        tw.Close();
        return sw.ToString();
      }

      set
      {
        XmlDocument xmlDocIn = new XmlDocument();
        // With no resolver, the parser does not fetch external DTDs or entities.
        xmlDocIn.XmlResolver = null;
        xmlDocIn.LoadXml(value);
        // The first fileset element anywhere in the document is used; one must exist, because Load
        // reads its attributes at once.
        XmlNode fileset = xmlDocIn.SelectSingleNode(FileSystemScanner.FileSetXPath);
        this.Load(fileset);
      }
    }

    public void Load(string filename)
    {
      XmlDocument config = new XmlDocument();
      config.XmlResolver = null;
      config.Load(filename);
      XmlNode fileset = config.SelectSingleNode(FileSystemScanner.FileSetXPath);
      Load(fileset);
    }

    /// <summary>
    /// Replaces both pattern sets. A basedir attribute is made absolute and applied to includes
    /// only, while excludes stay as written, so relative ones later get the ** prefix in
    /// ScanFilter.
    /// </summary>
    public void Load(XmlNode fileset)
    {
      XmlAttribute attr = fileset.Attributes["basedir"];
      FileSystemName basedir;
      if (attr != null)
      {
        basedir = FileSystemName.CreateDirectoryName(attr.Value);
        basedir.EnsureAbsolute();
      }
      else
      {
        basedir = new FileSystemName();
      }

      _include.Clear();
      foreach (XmlNode node in fileset.SelectNodes("child::includes"))
      {
        XmlAttribute nattr = node.Attributes["name"];
        // The name attribute takes precedence; without it, the element's text is the pattern.
        string name = (nattr == null) ? node.InnerText : nattr.Value;
        FileSystemName fsn = FileSystemName.CreateFileName(name);
        if (!basedir.IsEmpty)
        {
          fsn.EnsureAbsolute(basedir.FullName);
        }
        _include.Add(fsn);
      }

      _exclude.Clear();
      foreach (XmlNode node in fileset.SelectNodes("child::excludes"))
      {
        XmlAttribute nattr = node.Attributes["name"];
        string name = (nattr == null) ? node.InnerText : nattr.Value;
        _exclude.Add(name);
      }
    }

    public void Save(string filename)
    {
      // Writes a UTF-8 XML document whose root element is the fileset written by ToXml.
      XmlTextWriter tw = new XmlTextWriter(filename, System.Text.Encoding.UTF8);
      tw.Formatting = System.Xml.Formatting.Indented;
      tw.WriteStartDocument();
      this.ToXml(tw);
      tw.WriteEndDocument();
      tw.Close();
    }

    /// <summary>
    /// files is both input and output: null gives a new FileSet of matches, while an existing set
    /// has the matches added to it, and the returned set is stored back in files. The progress
    /// handler is attached only for this run.
    /// </summary>
    public void Execute(ref FileSet files)
    {
      // The search roots come from the include patterns alone, and excludes only drop matches
      // later.
      FileSet sFiles = SearchTransform.Execute(_include);
      ScanFilter filter = new ScanFilter(_include, _exclude);

      ScannerProcess process = new ScannerProcess(filter, files);
      ProgressHandler binding = new ProgressHandler(DoProgress);
      process.Progress += binding;
      files = process.Execute(sFiles);
      process.Progress -= binding;
    }

    public event ProgressHandler Progress;
    private void DoProgress(Object sender, ProgressEventArgs args)
    {
      // Bubbles the event up
      if (Progress != null)
      {
        // Raises the event again with the scanner, not the inner process, as sender.
        Progress(this, args);
      }
    }
  }
}
