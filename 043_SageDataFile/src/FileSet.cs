/*
 * Holds a tree of file system names grouped by volume, with one VolumeNode per volume in a
 * case-insensitive Hashtable keyed by volume ID, where the empty ID is the relative volume. Adding
 * a name finds or creates its volume: a volume that is named explicitly is marked non-virtual, and
 * one created only to hold a deeper name is marked virtual. Walk passes one FileContext through
 * the volumes in turn and times the walk, and Match and MatchAll run a MatchVisitor over that walk
 * to collect nodes.
 */
using System;
using System.Collections;

namespace Sage.Data.File
{
  public class FileSet : IEnumerable
  {
    /// <summary>
    /// Maps volume ID to VolumeNode; because of the case-insensitive comparer, IDs that differ only
    /// in case share one entry.
    /// </summary>
    private Hashtable _volumes;
    private string _lastWalkTime;

    public FileSet() : this(null) { }

    public FileSet(string[] files)
    {
      // case insensitive compare
      _volumes = new Hashtable(new CaseInsensitiveHashCodeProvider(),
                               new CaseInsensitiveComparer());

      if (files != null)
      {
        AddRange(files);
      }

      // LastWalkTime returns this until a walk has completed.
      _lastWalkTime = "none";
    }

    public bool HasRelativeVolume
    {
      get
      {
        return _volumes.Contains(String.Empty);
      }
    }

    public VolumeNode this[string volume]
    {
      get
      {
        return _volumes[volume] as VolumeNode;
      }
    }

    public VolumeNode RelativeVolume
    {
      get
      {
        return _volumes[String.Empty] as VolumeNode;
      }
    }

    public int VolumeCount
    {
      get
      {
        return _volumes.Count;
      }
    }

    public ulong Size
    {
	    get
	    {
        ulong size = 0;
        // Relies on this call leaving a ulong NODE_SIZE attribute on every volume; the unboxing
        // cast below throws if the attribute is missing or holds another type.
        DecorateFileInfo.NodeSize(this, true);
        foreach (DictionaryEntry pair in _volumes)
        {
          VolumeNode vol = pair.Value as VolumeNode;
          size += (ulong)vol.Attributes["NODE_SIZE"];
        }
        return size;
	    }
    }

    public void Clear()
    {
      _volumes.Clear();
    }

    public IFileSystemNode Find(string name)
    {
      return Find(new FileSystemName(name));
    }

    public IFileSystemNode Find(FileSystemName name)
    {
      string vname = name.Volume;
      // A name whose volume is not in the set is not found, and the result is null.
      if (_volumes.Contains(vname))
      {
        return this[vname].Find(name);
      }

      return null;
    }

    public IFileSystemNode Add(string name)
    {
      return Add(new FileSystemName(name));
    }

    public IFileSystemNode Add(FileSystemName fsName)
    {
      string vname = fsName.Volume;
      // An existing volume takes the name as it is, and its virtual flag is not touched here.
      if (_volumes.Contains(vname))
      {
        return this[vname].Add(fsName);
      }

      // For example, adding a file name on a new volume creates that volume as virtual and adds
      // the file beneath it, while adding the bare volume name returns the new volume itself.
      VolumeNode vol = new VolumeNode(vname);
      _volumes.Add(vol.ID, vol);
      if (fsName.IsVolume)
      {
        // the volume has been explicitly added
        vol.SetVirtual(false);
        return vol;
      }

      // the volume has been implicitly added so
      // mark it as virtual
      vol.SetVirtual(true);
      return vol.Add(fsName);
    }

    public IFileSystemNode Add(IFileSystemNode node)
    {
      string vname = node.Name.Volume;
      if (_volumes.Contains(vname))
      {
        return this[vname].Add(node);
      }

      VolumeNode vol = new VolumeNode(vname);
      _volumes.Add(vol.ID, vol);
      if (node.Name.IsVolume)
      {
        // the volume has been explicitly added
        vol.SetVirtual(false);
        return vol;
      }

      // the volume has been implicitly added so
      // mark it as virtual
      vol.SetVirtual(true);
      return vol.Add(node);
    }

    /// <summary>
    /// foreach over a null array throws, so callers must pass a non-null array; the constructor
    /// checks before calling.
    /// </summary>
    public void AddRange(string[] names)
    {
      foreach (string name in names)
      {
        Add(new FileSystemName(name));
      }
    }

    public void AddRange(FileSystemName[] names)
    {
      foreach (FileSystemName name in names)
      {
        Add(name);
      }
    }

    public void AddRange(IFileSystemNode[] nodes)
    {
      foreach (IFileSystemNode node in nodes)
      {
        Add(node);
      }
    }

    public IEnumerator GetEnumerator()
    {
      return _volumes.Values.GetEnumerator();
    }

    /// <summary>
    /// An unknown volume is skipped and leaves LastWalkTime unchanged.
    /// </summary>
    public void Walk(string volume, IFileTreeVisitor visitor)
    {
      FileContext context = new FileContext();
      VolumeNode vol = this[volume];
      if (vol != null)
      {
        Sage.Common.QueryPerfTimer timer = new Sage.Common.QueryPerfTimer();
        vol.Walk(context, visitor);
        _lastWalkTime = timer.Interval;
      }
    }

    public void Walk(IFileTreeVisitor visitor)
    {
      // One FileContext is shared, and VolumeNode.Walk pops what it pushes, so each volume starts
      // from the same context depth; Hashtable order means the volumes come in no fixed order.
      FileContext context = new FileContext();
      Sage.Common.QueryPerfTimer timer = new Sage.Common.QueryPerfTimer();
      foreach (VolumeNode vol in _volumes.Values)
      {
        vol.Walk(context, visitor);
      }
      _lastWalkTime = timer.Interval;
    }

    public string LastWalkTime
    {
      get
      {
        return _lastWalkTime;
      }
    }

    /// <summary>
    /// Match does not enter data files, so nodes below them are never tested.
    /// </summary>
    public IFileSystemNode[] Match(params FileContextMatch[] matches)
    {
      MatchVisitor v = new MatchVisitor(matches, false);
      this.Walk(v);
      return v.Results;
    }

    /// <summary>
    /// MatchAll also visits the children of data files.
    /// </summary>
    public IFileSystemNode[] MatchAll(params FileContextMatch[] matches)
    {
      MatchVisitor v = new MatchVisitor(matches, true);
      this.Walk(v);
      return v.Results;
    }
  }
}
