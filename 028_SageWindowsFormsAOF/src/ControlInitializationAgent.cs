/*
 * Agent that, on activation, reads a control collection and an AgentControlExtender from the
 * working set under configurable names and fits each control to its metadata. For an ordinary
 * control it finds the field by the extender's source table and mapping name, attaches a
 * ControlTextGuard, and offers the control to a fixed list of initializers, stopping at the first
 * that accepts it. It then recurses into the control's children. A data-bound grid has each bound
 * column passed to ColumnInitializer once, either when it already has a data source or later, when
 * its binder's data source changes. ControlInitialize applies the same setup to one control using
 * parameters read from a message's extended XML.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;

using Sage.AOF;
using Sage.Data.AOF;
using Sage.Data.CRE;
using Sage.Windows.Forms.AOF;
using Sage.Business.CRE;
using Sage.Messaging;

using Syncfusion.Windows.Forms.Grid;
using Syncfusion.Windows.Forms.Tools;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Initializes all controls within a given container control according to
	/// service Metadata information.
	/// </summary>
	[AgentTargets("ControlInitialize"), Category("Presentation"), Description("Scans the controls in the given control container and initializes them with metadata information.  This includes grids and works recursively.")]
	public class ControlInitializationAgent : Agent, IDisposable
	{
		/// <summary>
		/// Public mirror of MetaDataLoader.ConnectionType, exposed as the agent property; the
		/// getter and setter translate one to one.
		/// </summary>
		public enum MetaDataSource
		{
			System,
			Accounting,
			EstimatingData,
			EstimatingDatabase
		}

		MetaDataLoader metaDataLoader = new MetaDataLoader();
		FormattingService formattingServices;
		AgentControlExtender agentControlExtender;

		MetaDataLoader.ConnectionType connectionType = MetaDataLoader.ConnectionType.Accounting;

		string controlExtender = "ControlExtender";
		string controlContainer = "ControlContainer";

		/// <summary>
		/// Order matters because InitializeControl stops at the first initializer that returns
		/// true.
		/// </summary>
		ArrayList controlInitializers = new ArrayList();
		/// <summary>
		/// Used as a set: a grid present here is never initialized again.
		/// </summary>
		Hashtable initializedGrids = new Hashtable();
		/// <summary>
		/// Maps each grid's binder back to its grid so Binder_DataSourceChanged can find which grid
		/// changed.
		/// </summary>
		Hashtable binderToGrid = new Hashtable();

		public ControlInitializationAgent()
		{
			controlInitializers.Add(new ListInitializer());
			controlInitializers.Add(new LabelInitializer());
			controlInitializers.Add(new ComboBoxInitializer());
			controlInitializers.Add(new NumericInitializer());
			controlInitializers.Add(new CurrencyTextBoxInitializer());
			controlInitializers.Add(new TextBoxInitializer());
		}

		protected override void OnActivate()
		{
			// Both working-set entries must exist before activation; the collection is cast
			// without a null check.
			ICollection ctrls = (ICollection)workingSet.GetValue(this.ControlContainer);
			agentControlExtender = (AgentControlExtender)workingSet.GetValue(ControlExtender);
			foreach (object c in ctrls)
			{
				if (c is Control && !(c is GridDataBoundGrid))
				{
					InitializeControl((Control)c);
				}
				else if (c is GridDataBoundGrid)
				{
					InitializeGrid((GridDataBoundGrid)c);
				}
			}
		}

		#region Agent Properties
		[Category("Agent Properties"), Description("Which type of meta data to use when initializing the controls on the form")]
		public MetaDataSource MetaDataConnectionType
		{
			get 
			{
				// Accounting is returned if connectionType matches no case.
				MetaDataSource source = MetaDataSource.Accounting;

				switch (connectionType)
				{
					case MetaDataLoader.ConnectionType.Accounting:
						source = MetaDataSource.Accounting;
						break;
					case MetaDataLoader.ConnectionType.EstimatingDatabase:
						source = MetaDataSource.EstimatingDatabase;
						break;
					case MetaDataLoader.ConnectionType.EstimatingData:
						source = MetaDataSource.EstimatingData;
						break;
					case MetaDataLoader.ConnectionType.System:
						source = MetaDataSource.System;
						break;
				}

				return source; 
			}
			set 
			{
				switch (value)
				{
					case MetaDataSource.Accounting:
						connectionType = MetaDataLoader.ConnectionType.Accounting;
						break;
					case MetaDataSource.EstimatingDatabase:
						connectionType = MetaDataLoader.ConnectionType.EstimatingDatabase;
						break;
					case MetaDataSource.EstimatingData:
						connectionType = MetaDataLoader.ConnectionType.EstimatingData;
						break;
					case MetaDataSource.System:
						connectionType = MetaDataLoader.ConnectionType.System;
						break;
				}
			}
		}

		[Category("Agent Properties"), Description("The name of the control container as it appears in the working set")]
		public string ControlContainer
		{
			get {return controlContainer;}
			set {controlContainer = value;}
		}
		[Category("Agent Properties"), Description("The name of the control extender as it appears in the working set")]
		public string ControlExtender
		{
			get {return controlExtender;}
			set {controlExtender = value;}
		}
		#endregion

		private void Binder_DataSourceChanged(object sender, EventArgs e)
		{
			// InitializeGridWithSource ignores a null grid, so an unregistered binder does
			// nothing.
			InitializeGridWithSource(((GridDataBoundGrid)binderToGrid[((GridModelDataBinder)sender)]));
		}

		private void InitializeControl(Control c)
		{
			string mappingName = agentControlExtender.GetMappingName(c);
			string sourceName = agentControlExtender.GetSourceTableName(c);
			IDataField field = null;
			// This lookup only feeds the guard's capitalization flag; the overload below loads the
			// metadata again for the initializers.
			IMetaDataTable table = metaDataLoader.GetMetaData(sourceName, connectionType);
			if (table != null && mappingName != null && mappingName.Length > 0)
			{
				field = table[mappingName];
			}
			// The guard gets false when no field is found; it is not kept in any field here.
			new ControlTextGuard(c, field != null && field.AlphaCapitals);

			InitializeControl(c, sourceName, mappingName);
		}

		private void InitializeControl(Control c, string tableName, string mappingName)
		{
			IMetaDataTable table = metaDataLoader.GetMetaData(tableName, connectionType);
			
			IDataField field = null;
			if (table != null && mappingName != null && mappingName.Length > 0)
			{
				field = table[mappingName];
			}

			foreach (IControlInitializer controlInitializer in controlInitializers)
			{
				// Handle the assignment of metadata to controls
				if (controlInitializer.Initialize(c, field, FormattingServices))
				{
					break;
				}
			}

			// Children go through the one-argument overload, so each child also gets a
			// ControlTextGuard.
			foreach (Control c1 in c.Controls)
			{
				if (!(c1 is GridDataBoundGrid))
				{
					InitializeControl(c1);
				}
				else
				{
					InitializeGrid((GridDataBoundGrid)c1);
				}
			}

		}

		private void InitializeGrid(GridDataBoundGrid grid)
		{
			if (grid.DataSource != null)
			{
				InitializeGridWithSource(grid);
			}
			// Hashtable.Add throws if this binder is already registered, for example when the same
			// grid is reached twice.
			binderToGrid.Add(grid.DataBoundGridModel.Binder, grid);
			grid.DataBoundGridModel.Binder.DataSourceChanged += new EventHandler(Binder_DataSourceChanged);

			// The grid also gets a text guard built from the extender and the current connection
			// type.
			new GridTextGuard(grid, agentControlExtender, connectionType);

		}
		private void InitializeGridWithSource(GridDataBoundGrid grid)
		{
			if (grid != null)
			{

				if (initializedGrids[grid] == null)
				{

					string tableName = agentControlExtender.GetSourceTableName(grid);

					// Returning before the grid is marked lets a later DataSourceChanged try it
					// again.
					if (tableName == null)
						return;

                    // loop through them all
                    foreach (GridBoundColumn column in grid.GridBoundColumns)
                    {
                        // setup a column initializer
                        ColumnInitializer init = new ColumnInitializer(grid);

                        string mappingName = column.MappingName;

                        IMetaDataTable table = metaDataLoader.GetMetaData(tableName, connectionType);

                        IDataField field = null;

                        if (table != null)
                        {
                            // With no metadata the field stays null, ColumnInitializer returns
                            // false and the column is left unchanged.
                            field = table[mappingName];
                        }
                        // initialize it with some metadata
                        init.Initialize(column, field, FormattingServices);
                    }

					// The grid is marked only after all columns are done.
					initializedGrids.Add(grid, grid);
				}
			}
		}//end method InitializeGridWithSource()

		private FormattingService FormattingServices
		{
			get
			{
				if (formattingServices == null)
				{
					formattingServices = new FormattingService();
				}
				return formattingServices;
			}
		}

		// Event Handler
		private void ControlInitialize(IMessageTypeDescriptorReader reader, object argument)
		{
			if (argument is Control)
			{
				// We are only concerned with extended xml
				if (reader != null && reader.ExtendedXml != null)
				{
					// Create a reader that steps thru only elements ignoring spaces, etc.
					XmlTextReader xmlReader = new XmlTextReader(reader.ExtendedXml, XmlNodeType.Element, null);
					// A null resolver keeps the reader from fetching external resources referenced
					// by the XML.
					xmlReader.XmlResolver = null;
					// Are we done reading the XML yet?
					bool looping = true;
					// Start at the first node (looking for InitializeParameters) ignoring first element being the XmlDeclaration
					while ( xmlReader.Name != "InitializeParameters" && looping == true ) 
					{
						// Read returns false at the end of the document, which ends the search.
						looping = xmlReader.Read();
					}

					// If we are still looping, then attribute has been found
					if ( looping == true && xmlReader.Name == "InitializeParameters" )
					{
						string tableName = xmlReader["SourceTableName"];
						string mappingName = xmlReader["MappingName"];
						string instance = xmlReader["InstanceName"];

						// Runs when both names are non-empty and no InstanceName is given, or when
						// InstanceName equals this agent's InstanceName, whatever the names.
						if ( ( tableName!= null && tableName != String.Empty && mappingName != null && mappingName != String.Empty && instance == null ) || instance == InstanceName)
						{
							// The three-argument overload attaches no ControlTextGuard to this
							// control, though its children still get one through recursion.
							this.InitializeControl((Control) argument, tableName, mappingName);
						}
					}
				}
			}
		}//end method ControlInitialize()
	}//end class ControlInitializationAgent
}//end namespace Sage.Windows.Forms.AOF
