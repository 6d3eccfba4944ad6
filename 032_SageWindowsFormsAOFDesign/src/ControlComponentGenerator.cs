/*
 * Generates design-time Windows Forms controls from a DataTable whose rows each describe one
 * column. For each row it picks a control type and name, replaces any component with that name,
 * creates the control and a label, stacks each pair 40 pixels below the previous one, and writes
 * both names back into the row. It then finds or creates one extender component named
 * agentControlExtender and uses the saved names to tag every control and label with its column,
 * mapping and table names. Last, it replaces the table's << and >> buttons, wraps each in a
 * NavigationButton, and places them under the last row.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using Syncfusion.Windows.Forms.Tools;
using Sage.Windows.Forms.AOF;
using Sage.Data;

namespace Sage.Windows.Forms.AOF.Design 
{	
	public class ControlComponentGenerator :  IGenerateBoundComponents
	{
		/// <summary>
		/// The rows must carry ColumnName, BaseColumnName, ListData, FieldType, CorrespondenceCode,
		/// DataType and ColumnSize. binderObject must be sited so the designer host can be fetched.
		/// The order matters: each row is created before ExtendControls reads the names stored in
		/// it.
		/// </summary>
		public void Generate(DataTable table, BinderEngine engine, BinderBase binderObject)
		{
			IDesignerHost host = (IDesignerHost) binderObject.Site.GetService( typeof(IDesignerHost ));

			//Add columns to store the control name and label name into the table
			table.Columns.Add("ComponentName");			
			// InitializeComponentAndLabel fills these two columns and ExtendControls reads them
			// back. DataColumnCollection.Add throws DuplicateNameException if the table already
			// has a column with either name.
			table.Columns.Add("LabelName");			

			//Controls vertical positions
			int vertical = 0;

			// Create the controls which are later generated into a form, and the labels associated with each control
			string componentName;
			Type controlType;
			foreach(DataRow dataRow in table.Rows)
			{
				componentName = "";
				// Placeholder values only; GetComponentSettings always assigns both out
				// parameters.
				controlType = typeof(Int32);			

				//Get Component (Control and Label) Name and Type
				GetComponentSettings(engine, dataRow, out componentName, out controlType);

                // The returned position feeds the next row, so with three rows the pairs sit at y
                // = 0, 40 and 80, and the navigators get y = 120.
                vertical = InitializeComponentAndLabel(dataRow, host, componentName, controlType, vertical);
			}

			//Create an extender for the controls.
			AgentControlExtender extender = (AgentControlExtender) AddExtender(host);

			//Use the extender to extend the controls
			ExtendControls(extender, host, table);

			//Create the navigation buttons for this table
			CreateNavigators(host, extender, table.TableName, vertical);

		}

		private void CreateNavigators(IDesignerHost host, AgentControlExtender extender, string tableName, int vertical)
		{						
			// Each name includes the table name, so generating the same table again replaces its
			// four components instead of adding more.
			string nextButtonName = string.Format("nextButton_for_{0}", tableName);
			string previousButtonName = string.Format("previousButton_for_{0}", tableName);

			string nextNavButtonName = string.Format("nextNavButton_for_{0}", tableName);
			string previousNavButtonName = string.Format("previousNavButton_for_{0}", tableName);

			//Destroy the components if they already exist
			if(host.Container.Components[nextButtonName] != null)
				host.DestroyComponent(host.Container.Components[nextButtonName]);
			if(host.Container.Components[previousButtonName] != null)
				host.DestroyComponent(host.Container.Components[previousButtonName]);
			if(host.Container.Components[nextNavButtonName] != null)
				host.DestroyComponent(host.Container.Components[nextNavButtonName]);
			if(host.Container.Components[previousNavButtonName] != null)
				host.DestroyComponent(host.Container.Components[previousNavButtonName]);
			
			//Get the host control
			Control hostControl = (Control)host.Container.Components[0];
			
			// Create the buttons which are later generated into a form						
			IComponent nextButton = host.CreateComponent(typeof(Button), nextButtonName);
			// The button is added to the container before it is resized, positioned or wrapped.
			host.Container.Add(nextButton);
			IComponent previousButton = host.CreateComponent(typeof(Button), previousButtonName);
			host.Container.Add(previousButton);

			Button nextCast =(Button)nextButton;
			Button previousCast =(Button)previousButton;
			
			previousCast.Size = new System.Drawing.Size(25,16);
			// Previous sits at x = 10 and next at x = 40, both at the vertical offset just below
			// the last generated row.
			previousCast.Location = new System.Drawing.Point(10, vertical);
			previousCast.Text = "<<";

			nextCast.Size = new System.Drawing.Size(25,16);
			nextCast.Location = new System.Drawing.Point(40, vertical);
			nextCast.Text = ">>";

			//Now create the navigator components
			IComponent nextNavigator = host.CreateComponent(typeof(NavigationButton), nextNavButtonName);
			IComponent previousNavigator = host.CreateComponent(typeof(NavigationButton), previousNavButtonName);
			// The NavigationButton wrappers have no visual; they link each Button to the table
			// name.
			host.Container.Add(nextNavigator);
			host.Container.Add(previousNavigator);

			((NavigationButton)nextNavigator).Button = nextCast;
			((NavigationButton)nextNavigator).Table = tableName;

			((NavigationButton)previousNavigator).Button = previousCast;
			((NavigationButton)previousNavigator).Table = tableName;
			
			//Add our buttons to the extender
			extender.NextButtons.Add(nextNavigator);
			// The extender keeps these lists, which is how the buttons are tied to the controls it
			// extends.
			extender.PreviousButtons.Add(previousNavigator);

			//Next, add the buttons to the host control
			hostControl.Controls.Add(nextCast);
			// The host control is the first component in the container, the same one
			// InitializeComponentAndLabel adds controls to.
			hostControl.Controls.Add(previousCast);

		}

		/// <summary>
		/// Looks up each control and label by the names InitializeComponentAndLabel stored in the
		/// row. It gives both the same four extender values, and the table name serves as both
		/// TableName and SourceTableName.
		/// </summary>
		private void ExtendControls(AgentControlExtender extender, IDesignerHost host, DataTable table)
		{
			IComponent control, label;

			foreach(DataRow dataRow in table.Rows)
			{
				//Get the host control
				control = host.Container.Components[(string)dataRow["ComponentName"]];

				//Get the host label
				label = host.Container.Components[(string)dataRow["LabelName"]];
			
				//Extend our control and its label
				extender.SetColumnName(control, dataRow["BaseColumnName"]);
				extender.SetMappingName(control, dataRow["ColumnName"]);
				extender.SetTableName(control, table.TableName);
				extender.SetSourceTableName(control, table.TableName);

				extender.SetColumnName(label, dataRow["BaseColumnName"]);
				extender.SetMappingName(label, dataRow["ColumnName"]);
				extender.SetTableName(label, table.TableName);
				extender.SetSourceTableName(label, table.TableName);
				
			}
		}

		/// <summary>
		/// Finds or creates the component named agentControlExtender. Only a new one is registered
		/// with IExtenderProviderService; an existing one is returned as it is. Generate casts the
		/// result to AgentControlExtender.
		/// </summary>
		private IComponent AddExtender(IDesignerHost host)
		{
			IExtenderProviderService extenderService = (IExtenderProviderService) host.GetService(typeof(IExtenderProviderService));
			string componentName = "agentControlExtender";
			IComponent extenderComponent = null;

			if(host.Container.Components[componentName] == null)
			{
				extenderComponent = host.CreateComponent(typeof(AgentControlExtender), componentName);
				host.Container.Add(extenderComponent);
				extenderService.AddExtenderProvider((IExtenderProvider)extenderComponent);
			}
			else
				extenderComponent = host.Container.Components[componentName];
			
			return extenderComponent;
		}

		/// <summary>
		/// The checks run in order of precedence: non-empty list data first, then the field-type
		/// rules, then the CLR data type.
		/// </summary>
		private void GetComponentSettings(BinderEngine engine, DataRow dataRow, out string name, out Type type)
		{
			//Determine whether we are generating a list
			if(dataRow["ListData"] != null && !(dataRow["ListData"] is System.DBNull))
			{
				DataSet ds = (DataSet)dataRow["ListData"];
				// A ListData DataSet with no tables, or with an empty first table, falls through
				// to the checks below.
				if(ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
				{
					name = engine.CleanName((string)dataRow["ColumnName"] + "_comboBox");
					type = typeof(ComboBox);
					return;
				}
			}
			
			// && binds tighter than ||, so this means X_COMBO, or X_ALPHA with a non-zero
			// CorrespondenceCode.
			if((string)dataRow["FieldType"] == "X_COMBO" || (int)dataRow["CorrespondenceCode"] != 0 && (string)dataRow["FieldType"] == "X_ALPHA")
			{
				name = engine.CleanName((string)dataRow["ColumnName"] + "_comboBox");
				type = typeof(ComboBox);
				return;
			}

			// Example: a column Qty of type System.Int16 yields CleanName("Qty_integerTextBox")
			// and IntegerTextBox.
			switch(((Type)dataRow["DataType"]).FullName)
			{
				case "System.DateTime":
					name = engine.CleanName((string)dataRow["ColumnName"] + "_dateTime");
					type = typeof(DateTimePicker);
					break;
				case "System.Boolean":
					name = engine.CleanName((string)dataRow["ColumnName"] + "_checkBox");
					type = typeof(CheckBox);
					break;
				case "System.UInt32":
				case "System.UInt64":
				case "System.UInt16":
				case "System.Int32":
				case "System.Int64":
				case "System.Int16":
					name = engine.CleanName((string)dataRow["ColumnName"] + "_integerTextBox");
					type = typeof(IntegerTextBox);
					break;
				case "System.Double":
					name = engine.CleanName((string)dataRow["ColumnName"] + "_integerTextBox");
					type = typeof(DoubleTextBox);
					break;
				// Every other type, such as String, Decimal or Single, falls back to a plain
				// TextBox.
				default:
					name = engine.CleanName((string)dataRow["ColumnName"] + "_textBox");
					type = typeof(TextBox);
					break;
			}

		}

		/// <summary>
		/// Returns the vertical offset plus 40, which is the position for the next row's pair.
		/// </summary>
		private int InitializeComponentAndLabel(DataRow dataRow, IDesignerHost host, string name, Type type, int vertical)
		{
			int myVertical = vertical;
			//Get the host control
			Control hostControl = (Control)host.Container.Components[0];

			//Determine what the label name will be
			string componentLabelName = string.Format("{0}_label", name);

			//Save off the settings...we'll need them later
			dataRow["ComponentName"] = name;
			// ExtendControls later looks the components up by these stored names.
			dataRow["LabelName"] = componentLabelName;

			//Destroy the components if they already exist
			if(host.Container.Components[name] != null)
				host.DestroyComponent(host.Container.Components[name]);
			// Any component that already has either name is destroyed first, so CreateComponent
			// does not collide with it on regeneration.
			if(host.Container.Components[componentLabelName] != null)
				host.DestroyComponent(host.Container.Components[componentLabelName]);
			
			// Create the controls which are later generated into a form, and the labels associated with each control						
			IComponent control = host.CreateComponent(type, name);
			IComponent label = host.CreateComponent(typeof(Label), componentLabelName);
			host.Container.Add(control);
			((Control)label).Text = (string)dataRow["ColumnName"];

			// Most controls show <<BaseColumnName>> as placeholder text. A CheckBox shows
			// ColumnName as its own caption and hides the separate label. If setting Text throws,
			// the control keeps its default text and generation continues.
			try
			{
				if(!(control is CheckBox))
					((Control)control).Text = string.Format("<<{0}>>", (string)dataRow["BaseColumnName"]);
				else
				{
					((Control)control).Text = (string)dataRow["ColumnName"];
					((Control)label).Visible = false;
				}
			}
			catch{}



			((Control)control).Size = new System.Drawing.Size(100,15);
			((Control)control).Location = new System.Drawing.Point(110, myVertical);	
	    
			((Control)label).Size = new System.Drawing.Size(100,15);
			((Control)label).Location = new System.Drawing.Point(10, myVertical);

			// DropDownList stops free typing, so a value can only be picked from the list.
			if(control is ComboBox)
			{
				((ComboBox)control).DropDownStyle = ComboBoxStyle.DropDownList;
				((ComboBox)control).MaxLength = (int)dataRow["ColumnSize"];
			}

			if(control is TextBox)
			{
				((TextBox)control).MaxLength = (int)dataRow["ColumnSize"];
			}
				

			// Every label sits at x = 10 and every control at x = 110, 40 pixels apart vertically.
			myVertical += 40;

			// The label is added to the host's Controls before the control.
			hostControl.Controls.Add((Control)label);
			hostControl.Controls.Add((Control)control);

			return myVertical;
		}
	}
}
