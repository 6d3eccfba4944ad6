/*
 * Collects, during a file tree walk, every volume, directory, data file and file whose FileContext
 * passes all the given FileContextMatch tests, and Results returns them in visit order. Whether
 * the walk enters data files is fixed at construction.
 */
using System.Collections;

namespace Sage.Data.File
{
  public class MatchVisitor : IFileTreeVisitor
  {
    private FileContextMatch[] _matches;
    private bool _visitDataFileChildren;
    private ArrayList _results = new ArrayList();

    public MatchVisitor(FileContextMatch[] matches) : this(matches, false) {}

    public MatchVisitor(FileContextMatch[] matches, bool visitDataFileChildren)
    {
      _matches = matches;
      _visitDataFileChildren = visitDataFileChildren;
    }

    public IFileSystemNode[] Results
    {
      get
      {
        return _results.ToArray(typeof(IFileSystemNode)) as IFileSystemNode[];
      }
    }

    /// <summary>
    /// With an empty match array, every visited node is kept.
    /// </summary>
    private void DoMatch(FileContext context)
    {
      // every match must succeed for the node to be kept
      foreach (FileContextMatch match in _matches)
      {
        if (!match.IsMatch(context))
        {
          return;
        }
      }

      _results.Add(context.Node);
    }

    #region IFileTreeVisitor Members

    public bool VisitVolume_Begin(FileContext context)
    {
      DoMatch(context);
      return true;
    }

    public void VisitVolume_End(FileContext context)
    {
    }

    public bool VisitDirectory_Begin(FileContext context)
    {
      DoMatch(context);
      return true;
    }

    public void VisitDirectory_End(FileContext context)
    {
    }

    public bool VisitDataFile_Begin(FileContext context)
    {
      DoMatch(context);
      // The data file itself is tested either way, and its children are visited only when
      // visitDataFileChildren was true.
      return _visitDataFileChildren;
    }

    public void VisitDataFile_End(FileContext context)
    {
    }

    public void VisitFile(FileContext context)
    {
      DoMatch(context);
    }
    #endregion
  }
}
