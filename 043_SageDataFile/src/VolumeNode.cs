/*
 * Root directory node of one volume, whose ID, the volume part of its name, is the key a FileSet
 * stores it under.
 */
namespace Sage.Data.File
{
  // Volume node class
  public class VolumeNode : DirectoryNode
  {
    public VolumeNode(string name) : this(new FileSystemName(name)) {}
    public VolumeNode(FileSystemName name) : base(name)
    {
      if (!Name.IsVolume)
      {
        throw new System.ArgumentException("Name must be a volume file system name.");
      }
    }

    public string ID
    {
      get
      {
        return Name.Volume;
      }
    }

    public void Walk(FileContext context, IFileTreeVisitor visitor)
    {
      // Pop runs whether or not Begin returned true, so the shared context stays balanced when the
      // children and VisitVolume_End are skipped.
      context.Push(this);
      // volumes are always directories
      if (visitor.VisitVolume_Begin(context))
      {
        WalkChildren(context, visitor);
        visitor.VisitVolume_End(context);
      }
      context.Pop();
    }
  }
}
