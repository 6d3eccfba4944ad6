using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Sage.AOF;
using Sage.Diagnostics;
using System.Drawing;

namespace Sage.Windows.Forms.Shared
{
   [ProvideProperty("EnableDynamicTooltip", typeof(Control))]
   public partial class DynamicToolTipAgent : Sage.AOF.Agent, IExtenderProvider
   {
      #region Private instance variables
      /// <summary>
      /// Extender that shows the full text as a tooltip only on controls whose text is wider than
      /// the control.
      /// </summary>
      private ToolTip _toolTip = new ToolTip();
      private Control _graphicsProvider = null;
      /// <summary>
      /// Maps each control to its enabled flag. Controls with no entry count as enabled.
      /// </summary>
      private Hashtable _enableDisableSettings = new Hashtable();
      #endregion

      public DynamicToolTipAgent()
      {
      }
      /// <summary>
      /// On agent activation, sets tooltips for all the enabled controls
      /// </summary>
      protected override void OnActivate()
      {
         // Validate the values of all the tool tips that have been set.
         ArgumentValidator.ValidateNonNullReference(_toolTip, "ToolTipControl", GetType().Name);
         // ParentControl must be set before activation, because it supplies the Graphics object
         // used to measure text.
         ArgumentValidator.ValidateNonNullReference(this.ParentControl, "ParentControl", GetType().Name);

         // Only controls that the designer has touched through the extender property are in this
         // table, so other controls never get a tooltip.
         foreach (Control control in _enableDisableSettings.Keys)
         {
            if (GetEnableDynamicTooltip(control))
               this.SetupToolTip(control);
         }
      }

      #region Properties

      #region ToolTipControl
      /// <summary>
      /// Set's the tool tip control object for this agent.
      /// </summary>
      [DescriptionAttribute("Set the tool tip control for this agent")]
      public ToolTip ToolTipControl
      {
         get {return _toolTip;}
         set {_toolTip = value;}
      }
      #endregion

      #region ParentControl

      /// <summary>
      /// Set's the parent form or control that this agent is servicing.
      /// </summary>
      [DescriptionAttribute("Set this to the the parent form or control of this dynamic tool tip.  Do not set it to one of the sibling controls on this form.")]
      public Control ParentControl
      {
         get { return _graphicsProvider; }
         set { _graphicsProvider = value; }
      }
      #endregion
      #endregion

      #region Private Methods

      /// <summary>
      /// A helper function to helpt set up a dynamic tool tip on a control.
      /// </summary>
      /// <param name="control">control to setup a dynamic tooltip</param>
      private void SetupToolTip(Control control)
      {
         this.SetControlTip(control);
         // The tooltip is re-evaluated whenever the text changes.
         control.TextChanged +=new EventHandler(control_TextChanged);
      }

      /// <summary>
      /// Attempting to keep tool tip up to date on late text changes.
      /// </summary>
      /// <param name="sender"></param>
      /// <param name="e"></param>
      private void control_TextChanged(object sender, EventArgs e)
      {
         this.SetControlTip((Control)sender);
      }

      /// <summary>
      /// Common method to determine if a tip is needed for a control and apply it when necessary.
      /// </summary>
      /// <param name="control"></param>
      private void SetControlTip(Control control)
      {
         Graphics graphics = ParentControl.CreateGraphics();
         string text = GetControlText(control);

         // The width is rounded to whole pixels before comparing. Text that exactly fits gets no
         // tooltip.
         if (Math.Round(graphics.MeasureString(text, control.Font).Width, 0) > this.GetControlEditWidth(control))
         {
            this.SetTipText(control, text);
         }
         else
         {
            // An empty string clears any tooltip set earlier, once the text fits again.
            this.SetTipText(control, String.Empty);
         }

         graphics.Dispose();
      }

      private static string GetControlText(Control control)
      {
          return control.Text;
      }

      /// <summary>
      /// Determine the edit width of the control to calculate whether a dynamic tooltip is warranted
      /// </summary>
      /// <param name="control"></param>
      /// <returns></returns>
      private int GetControlEditWidth(Control control)
      {
         int width = control.Width;
         if (control is ComboBoxExt1)
         {
            // For ComboBoxExt1 the thumb width, less two 3D borders, is taken off. For example,
            // with a thumb of 16 and borders of 2, a width of 100 becomes 100 - (16 - 4) = 88.
            width = width - (SystemInformation.HorizontalScrollBarThumbWidth - (SystemInformation.Border3DSize.Width * 2));
         }
         return width;
      }

      /// <summary>
      /// Set the tooltip text onto the tip.
      /// </summary>
      /// <param name="control"></param>
      /// <param name="text"></param>
      private void SetTipText(Control control, string text)
      {
         _toolTip.SetToolTip(control, text);
         ComboBoxExt1 combo = control as ComboBoxExt1;
         if (combo != null)
         {
            // The combo's inner text box gets the same tip, so hovering over the edit area also
            // shows it.
            _toolTip.SetToolTip(combo.TextBox, text);
         }
      }
      #endregion

      #region Enable/Disable Tooltip Property
      /// <summary>
      /// Extends the properties of the controls that a tooltip can be applied to.
      /// This value passed to this method has already been cast to the Control class via the ProvideProperty attribute
      /// on the class.
      /// </summary>
      /// <param name="extendee">Control to disable the tool tip control in the designer.</param>
      /// <returns>Returns a value indicative of whether the user wants to enable the control or not  </returns>
      [DescriptionAttribute("Enable/Disable the dynamic tool tip")]
      public bool GetEnableDynamicTooltip(Control extendee)
      {
         // Reading the value for an unknown control adds it to the table as enabled, so after that
         // OnActivate will set it up.
         if (_enableDisableSettings.Contains(extendee) == false)
            _enableDisableSettings[extendee] = true;

         return (bool)_enableDisableSettings[extendee];
      }

      /// <summary>
      /// Enable or disable dynamic tooltip in the designer
      /// </summary>
      /// <param name="extendee">Control to enable or disable the control for</param>
      /// <param name="value">Is the dynamic tooltip enabled or disabled - the value is boxed - no way to declare otherwise per the interface implementation</param>
      [DescriptionAttribute("Enable/Disable the dynamic tool tip")]
      public void SetEnableDynamicTooltip(Control extendee, object value)
      {
         // A null value will be provided by the designer when the control is removed from the form.
         if (value == null)
         {
            // Removing the entry means the control will be treated as enabled if it is queried
            // again later.
            _enableDisableSettings.Remove(extendee);
            return;
         }

         _enableDisableSettings[extendee] = (bool)value;
      }
      #endregion
   }
}
