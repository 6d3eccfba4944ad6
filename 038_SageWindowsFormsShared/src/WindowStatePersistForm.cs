using System;
using System.Windows.Forms;

using Sage.Configuration;
using Sage.Diagnostics;

namespace Sage.Windows.Forms.Shared
{
  /// <summary>
  ///  Persists the state(size and position) of the window
  /// </summary>
  public class WindowStatePersistForm : Form
  {
    /// <summary>
    /// The instance id is combined with the form Name to key the saved state, so that several
    /// instances of one form class keep separate settings. It is null when the parameterless
    /// constructor is used.
    /// </summary>
    private string _instanceId;
    /// <summary>
    /// Store the size of the form
    /// </summary>
    protected bool StoreSize = true;

    /// <summary>
    /// Empty constructor
    /// </summary>
    public WindowStatePersistForm() : base()
    {
      // Auto-scaling is turned off so that a restored size is not rescaled again afterwards.
      this.AutoScale = false;
    }

    public WindowStatePersistForm(string instanceId) : this()
    {
      _instanceId = instanceId;
    }

    /// <summary>
    /// Set form position
    /// </summary>
    /// <param name="e"></param>
    protected override void  OnHandleCreated(EventArgs e)
    {
      // The saved position is loaded as soon as the handle exists, before the base handler runs.
      // StoreSize decides whether the size is restored as well as the position.
      FormStatePersist.LoadWindowPosition(this, _instanceId, StoreSize);
      base.OnHandleCreated(e);
    }

    /// <summary>
    /// Store form position
    /// </summary>
    /// <param name="e"></param>
    protected override void OnClosed(EventArgs e)
    {
      // The position is saved on close, using the same key and the same StoreSize rule as the
      // load.
      FormStatePersist.SaveWindowPosition(this, _instanceId, StoreSize);
      base.OnClosed(e);
    }

    /// <summary>
    /// Stores the passed in property
    /// </summary>
    /// <param name="propertyName">Name of the property to BE STORED</param>
    /// <param name="val"></param>
    protected virtual void SetPersistentProperty(string propertyName, string val)
    {
       // Each call opens its own serializer and saves straight away, so writing several properties
       // costs one save per property.
       StateSerializer s = new StateSerializer(this.Name, _instanceId);
       s.WriteProperty(propertyName, val);
       s.Save();
       s.Close();
    }

    /// <summary>
    /// Returns the value of the passed in persistent property.
    /// </summary>
    /// <param name="propertyName">Name of the property to be retrieved </param>
    /// <returns>value of the property</returns>
    protected virtual string GetPersistentProperty(string propertyName)
    {
      // The state is keyed by form Name and instance id, so Name must already be set before this
      // is called.
      StateSerializer s = new StateSerializer(this.Name, _instanceId);
      string val = s.ReadProperty(propertyName);
      s.Close();
      return val;
    }

  }
}
