using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;

using Sage.AOF;
using Sage.Diagnostics;
using Sage.Messaging;
using Sage.UI.Help;
using HelpProvider = Sage.UI.Help.HelpProvider;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Handles only "ShowHelpPage" messages; help requests raised by controls arrive through the
	/// HelpRequested handlers attached in OnActivate.
	/// </summary>
	[AgentTargets("ShowHelpPage", WorkingSetScope.BufferedObjectManager)]
	[Category("Presentation")]
	[Description("This will intercept ALL control help requests on a given form.  " +
		"If the control that is requesting help has information defined by the ts help provider, this agent will add name value pairs (parameters and their values) to the requested page.  " +
		"This information can then be extracted by the page and used to connect help to the calling process")]
	public class HelpPageAugmentationAgent : Agent
	{
		public const string AppShellInstanceId = "AppShellInstanceId";

		private Hashtable _parameters;
		private HelpProvider _helpProvider;
		private Form _targetForm;
		private string _workingSetNameOfParameters;

		/// <summary>
		/// Creates an XML message with the help page set in the proper XML format, including parameters added by the caller
		/// </summary>
		/// <param name="helpPage">the name of the help page to display</param>
		/// <param name="helpFile">the full path of the help file</param>
		/// <returns>XML formatted string representation</returns>
		public static string CreateXmlMessage(string helpPage, string helpFile)
		{
			// The attribute names "HelpPage" and "HelpFile" must match the names ShowHelpPage
			// reads back from an incoming message.
			MessageTypeDescriptor typeDescriptor = new MessageTypeDescriptor("ShowHelpPage");
			System.Xml.XmlDocument doc = new XmlDocument();
			// With no resolver, loading the message never fetches external DTDs or entities.
			doc.XmlResolver = null;
			doc.LoadXml(typeDescriptor.Xml);

			XmlAttribute p = doc.CreateAttribute("HelpPage");
			XmlAttribute f = doc.CreateAttribute("HelpFile");
			p.Value = helpPage;
			f.Value = helpFile;

			doc.DocumentElement.Attributes.Append(p);
			doc.DocumentElement.Attributes.Append(f);

			return doc.OuterXml;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public HelpPageAugmentationAgent()
		{
			// Default working-set key; change it through ParameterHashWorkingSetName before
			// activation, because OnActivate reads it.
			_workingSetNameOfParameters = "HelpPageAugmentationAgent_Parameters";
			// Starts empty so AugmentHelpPage has a table to enumerate before activation.
			// OnActivate replaces it with the table from the working set.
			_parameters = new Hashtable();
		}

		/// <summary>
		/// The working set will have been stuffed with the proper values by the calling process; activate to pull out these values
		/// </summary>
		protected override void OnActivate()
		{
			//validate input
			ArgumentValidator.ValidateNonNullReference(_targetForm, "TargetForm", "HelpPageAugmentationAgent");
			// Both TargetForm and HelpProvider must be set before activation.
			ArgumentValidator.ValidateNonNullReference(_helpProvider, "HelpProvider", "HelpPageAugmentationAgent");

			//get the hashtable and hook up to the controls
			_parameters = (Hashtable)this.workingSet.GetValue(_workingSetNameOfParameters);
			// Only controls present at this point are hooked; controls added later get no
			// augmentation. Each activation adds another handler to every control.
			ConnectToControls(_targetForm);
		}

		/// <summary>
		/// When this gets hit, augment the help page with the parameter information
		/// </summary>
		/// <param name="reader">message</param>
		/// <param name="argument">source object</param>
		private void ShowHelpPage(IMessageTypeDescriptorReader reader, object argument)
		{
			// Messages for any other form are ignored.
			if (argument == this._targetForm)
			{
				// Any failure in this block is reported as the same FormatException: a missing
				// attribute, malformed XML, or an error from the help provider itself.
				try
				{
					XmlDocument doc = new XmlDocument();
					doc.XmlResolver = null;
					doc.LoadXml(reader.Xml);

					string page = doc.DocumentElement.Attributes["HelpPage"].Value;
					string file = doc.DocumentElement.Attributes["HelpFile"].Value;
					
					_helpProvider.ShowHelpPage(this._targetForm, file, AugmentHelpPage(page));
				}
				catch (Exception)
				{
					throw new FormatException(StringTable.GetString("IncorrectHelpMessageFormat"));
				}
			}
		}

		/// <summary>
		/// When this gets hit, augment the help page with the parameter information
		/// </summary>
		/// <param name="sender">control that raised the event</param>
		/// <param name="hlpevent">help event arguments</param>
		private void c_HelpRequested(object sender, HelpEventArgs hlpevent)
		{
			// Senders that are not controls are ignored.
			if (!(sender is Control)) return; //bad call

			// Controls without a registered help page are left alone; Handled stays false, so
			// default help processing still runs.
			if (_helpProvider != null && _helpProvider.GetHelpPage((Control)sender) != null)
			{
				string helpPage = AugmentHelpPage(_helpProvider.GetHelpPage((Control)sender));

				if (sender is Form)
				{
					// For a form, the form-level topic page is augmented and shown instead of the
					// per-control page. Overwriting it does not pile up parameters, because
					// AugmentHelpPage drops everything from the first '#'.
					this._helpProvider.FormHelpTopicPage = AugmentHelpPage(this._helpProvider.FormHelpTopicPage);
					this._helpProvider.ShowFormHelp();
				}
				else
				{
					_helpProvider.ShowHelpPage(_targetForm, _helpProvider.GetHelpFile((Control)sender), helpPage);
				}

				// Marks the request handled so default help processing does not also run.
				hlpevent.Handled = true;
			}
		}

		/// <summary>
		/// This is what is necessary to augment the help page
		/// </summary>
		/// <param name="helpPage">the original help page</param>
		/// <returns>an augmented help page</returns>
		private string AugmentHelpPage(string helpPage)
		{
			// Example: "page.htm#x=1" with the table {A: "5"} becomes "page.htm#A=5". Pair order
			// follows Hashtable enumeration and is not fixed. Keys and values are not escaped. A
			// non-string value throws InvalidCastException.
			string[] firstPartOfPage = helpPage.Split('#'); //strip off anything that might be in the file name as this would mess up the # formatting
			helpPage = firstPartOfPage[0];
			foreach (string key in _parameters.Keys)
			{
				string value = (string)_parameters[key];
				helpPage += string.Format("#{0}={1}", key, value);
			}
			return helpPage;
		}

		/// <summary>
		/// recursively connect to every control on the form to augment their help page
		/// </summary>
		/// <param name="container">a container to connect to</param>
		private void ConnectToControls(ContainerControl container)
		{
			// Every control that has children is walked into, including panels and group boxes.
			foreach (Control control in container.Controls)
			{
				control.HelpRequested += new HelpEventHandler(c_HelpRequested);
				if (control.HasChildren) ConnectToChildControls(control);
			}
		}

		/// <summary>
		/// recursively connect to every child control of the given parent
		/// </summary>
		/// <param name="parent">a control whose children are connected to</param>
		private void ConnectToChildControls(Control parent)
		{
			foreach (Control control in parent.Controls)
			{
				control.HelpRequested += new HelpEventHandler(c_HelpRequested);
				if (control.HasChildren) ConnectToChildControls(control);
			}
		}

		#region Properties
		/// <summary>
		/// This is the form that contains the controls to watch
		/// </summary>
		[Description("This is the form that contains the controls to watch")]
		[Category("Agent Properties")]
		public Form TargetForm
		{
			get { return _targetForm; }
			set 
			{ 
				_targetForm = value;
			}
		}

		/// <summary>
		/// The working set name that contains the values to augment the help page with
		/// </summary>
		[Description("The working set name of the parameter hashtable.")]
		[Category("Agent Properties")]
		public string ParameterHashWorkingSetName
		{
			get { return _workingSetNameOfParameters; }
			set { _workingSetNameOfParameters = value; }
		}

		/// <summary>
		/// The help provider used to show help after augmenting the page
		/// </summary>
		[Description("The help provider object used to call help after augmenting the page")]
		[Category("Agent Properties")]
		public HelpProvider HelpProvider
		{
			get { return _helpProvider; }
			set { _helpProvider = value; }
		}
		#endregion
	}
}
