using System;

namespace Sage.Data.CRE.Transactional
{
  /// <summary>
  /// TsioDataFile is an IVirtualDataFile C# implementation that connects to an .mkde
  /// Btrieve (as opposed to TPS) file.
  /// </summary>
  public sealed partial class TsioDataFile : IVirtualDataFile
  {
    private string m_filename;
    private CursorMode m_mode;
    private int m_tgn;
    private int m_fileNum;
    private IVirtualDictionary m_dict;
    private IVirtualData m_data;

    public TsioDataFile(IVirtualDataFolder dataFolder)
    {
      // TSIO doesn't need data folder so we don't keep a reference to the instance.

      this.m_filename = String.Empty;
      this.m_mode = CursorMode.Idle;
      this.m_tgn = -1;
      // A value of 0 marks no open file, and Close tests it before calling tsio_cls_file.
      this.m_fileNum = 0;
      this.m_dict = null;
      this.m_data = null;
    }

    #region IVirtualDataFile Members

    public string FileName
    {
      get { return this.m_filename; }
    }

    public CursorMode Mode
    {
      get { return this.m_mode; }
    }

    public int TransactionGroup
    {
      get { return this.m_tgn; }
    }

    public int FileNum
    {
      get { return this.m_fileNum; }
    }

    public IVirtualDictionary Dictionary
    {
      get { return this.m_dict; }
    }

    public IVirtualData Data
    {
      get { return this.m_data; }
    }

    public int ActivateKey(int keyNumber, bool activate)
    {
      // TSIO ignores key activations/deactivation the first of which is
      // the reason we don't keep a reference to the data folder object.

      return 0;
    }

    /// <summary>
    /// Returns 0 for any key number and always reports the key as inactive.
    /// </summary>
    public int IsKeyActive(int keynumber, out bool result)
    {
      // Ignore request for key activation and return inactive key state.

      result = false;
      return 0;
    }

    public void Open(string filename, CursorMode mode)
    {
      Open(filename, 0, mode, true);
    }

    public void Close()
    {
      if (this.m_fileNum != 0)
      {
        int status = Module.tsio_cls_file((short)this.m_fileNum);
        // Only status 0 clears the fields. On any other status the file number stays, so Close can
        // be retried.
        if (status == 0)
        {
          this.m_dict = null;
          this.m_data = null;
          this.m_filename = String.Empty;
          this.m_mode = CursorMode.Idle;
          this.m_fileNum = 0;
        }
        short dupKey = 0;
        Module.CheckShortStatus(status, dupKey, false, "", "");
      }
    }

    #endregion

    /// <summary>
    /// Closes a still-open file when collected, and __dtor then suppresses finalization.
    /// </summary>
    ~TsioDataFile()
    {
      try
      {
        Close();
      }
      catch (Exception)
      {
        // Errors from the native close cannot be reported during finalization.
      }
      this.__dtor();
    }

    public void __dtor()
    {
      GC.SuppressFinalize(this);
    }
  }
}
