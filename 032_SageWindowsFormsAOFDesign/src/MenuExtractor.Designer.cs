using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Sage.AOF;
using Syncfusion.Windows.Forms.Tools.XPMenus;

namespace Sage.Windows.Forms.AOF.Design
{
	public class MenuExtractor : Form
	{
		private System.Windows.Forms.ComboBox MenuManagers;
		private System.Windows.Forms.ComboBox Categories;
		private System.Windows.Forms.Button OK_Button;
		private System.Windows.Forms.Button Cancel_Button;
		private System.Windows.Forms.Label InstructionsLabel;
		private System.Windows.Forms.Label CategoryInstructionsLabel;

		private System.ComponentModel.Container components = null;

		private BarManager _selectedManager = null;
		private ImageList _theImageList = null;
		private string _imageListName = "";
		private GridAgentOrganizer _sourceComponent = null;

		public MenuExtractor(IComponent component)
		{
			_sourceComponent = (GridAgentOrganizer) component;
			_imageListName = string.Format("{0}_imageList",TypeDescriptor.GetComponentName(_sourceComponent));
			_theImageList = (ImageList) component.Site.Container.Components[_imageListName];
			
			InitializeComponent();

			foreach (IComponent menuManager in _sourceComponent.Site.Container.Components)
			{
				if(menuManager is BarManager)
				{
					MenuManagers.Items.Add(TypeDescriptor.GetComponentName(menuManager));
				}
			}
		}

		protected override void Dispose( bool disposing )
		{
			if ( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.InstructionsLabel = new System.Windows.Forms.Label();
			this.MenuManagers = new System.Windows.Forms.ComboBox();
			this.CategoryInstructionsLabel = new System.Windows.Forms.Label();
			this.Categories = new System.Windows.Forms.ComboBox();
			this.OK_Button = new System.Windows.Forms.Button();
			this.Cancel_Button = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// InstructionsLabel
			// 
			this.InstructionsLabel.Location = new System.Drawing.Point(16, 8);
			this.InstructionsLabel.Name = "InstructionsLabel";
			this.InstructionsLabel.Size = new System.Drawing.Size(232, 24);
			this.InstructionsLabel.TabIndex = 0;
			this.InstructionsLabel.Text = "Choose a Syncfusion Menu Manager";
			// 
			// MenuManagers
			// 
			this.MenuManagers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.MenuManagers.Location = new System.Drawing.Point(16, 40);
			this.MenuManagers.Name = "MenuManagers";
			this.MenuManagers.Size = new System.Drawing.Size(232, 21);
			this.MenuManagers.TabIndex = 1;
			this.MenuManagers.SelectedIndexChanged += new System.EventHandler(this.MenuManagers_SelectedIndexChanged);
			// 
			// CategoryInstructionsLabel
			// 
			this.CategoryInstructionsLabel.Location = new System.Drawing.Point(16, 72);
			this.CategoryInstructionsLabel.Name = "CategoryInstructionsLabel";
			this.CategoryInstructionsLabel.Size = new System.Drawing.Size(232, 32);
			this.CategoryInstructionsLabel.TabIndex = 2;
			this.CategoryInstructionsLabel.Text = "In which category do you want the agent menu items?";
			// 
			// Categories
			// 
			this.Categories.Location = new System.Drawing.Point(16, 112);
			this.Categories.Name = "Categories";
			this.Categories.Size = new System.Drawing.Size(232, 21);
			this.Categories.TabIndex = 3;
			// 
			// OK_Button
			// 
			this.OK_Button.Location = new System.Drawing.Point(88, 144);
			this.OK_Button.Name = "OK_Button";
			this.OK_Button.TabIndex = 4;
			this.OK_Button.Text = "OK";
			this.OK_Button.Click += new System.EventHandler(this.OK_Button_Click);
			// 
			// Cancel_Button
			// 
			this.Cancel_Button.Location = new System.Drawing.Point(174, 144);
			this.Cancel_Button.Name = "Cancel_Button";
			this.Cancel_Button.TabIndex = 5;
			this.Cancel_Button.Text = "Cancel";
			this.Cancel_Button.Click += new System.EventHandler(this.Cancel_Button_Click);
			// 
			// MenuExtractor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(258, 176);
			this.Controls.Add(this.Cancel_Button);
			this.Controls.Add(this.OK_Button);
			this.Controls.Add(this.Categories);
			this.Controls.Add(this.CategoryInstructionsLabel);
			this.Controls.Add(this.MenuManagers);
			this.Controls.Add(this.InstructionsLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MenuExtractor";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Menu Extractor";
			this.ResumeLayout(false);
		}
		#endregion
		private bool TestItem(System.Collections.ArrayList commandList, BarItem item)
		{
			foreach(BarItem bI in commandList)
			{
				if(bI.ID == item.ID)
					return false;
			}
			return true;
		}

		private bool HasUpdateUI(string methodName, IComponent c)
		{
			bool result = false;
			System.Reflection.MethodInfo[] methods = c.GetType().GetMethods(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
			foreach(System.Reflection.MethodInfo method in methods)
			{
				object[] attributes = method.GetCustomAttributes(typeof(CommandStateAttribute), true);
				if(attributes.Length > 0)
				{
					foreach(CommandStateAttribute attribute in attributes)
					{
						if(attribute.CommandState == methodName)
						{
							result = true;
							break;
						}
					}
				}
				if(result)
					break;
			}
			return result;
		}

		private bool ConfigureItem(BarItem item, IComponent c, string command, int categoryIndex)
		{
			bool result = true;
			item.ID = string.Join("_", new string[]{TypeDescriptor.GetComponentName(c), command});
			item.Text = command;
			item.CategoryIndex = categoryIndex;

			System.Reflection.MethodInfo method = c.GetType().GetMethod(command, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
			if(method != null)
			{
				object[] attributes = method.GetCustomAttributes(true);
				foreach(object attribute in attributes)
				{
					if(attribute is CommandIconAttribute)
					{
						if(_theImageList == null)
						{
							_theImageList = new ImageList();
							_sourceComponent.Container.Add(_theImageList, _imageListName);
						}
						_theImageList.Images.Add(new Icon(c.GetType().Assembly.GetManifestResourceStream(((CommandIconAttribute)attribute).IconResourcePath)));
						item.ImageList = _theImageList;
						item.ImageIndex = _theImageList.Images.Count - 1;
					}
					else if (attribute is CommandToolTipAttribute)
					{
						item.Tooltip = ((CommandToolTipAttribute)attribute).ToolTip;
					}
					else if(attribute is CommandTextAttribute)
					{
						item.Text = ((CommandTextAttribute)attribute).CommandText;
					}
					else if(attribute is CommandShortcutAttribute)
					{
						item.Shortcut = ((CommandShortcutAttribute)attribute).Shortcut;
					}
					else if(attribute is CommandStateAttribute)
					{
						result = false;
						break;
					}
				}	
				if(HasUpdateUI(method.Name, c))
				{
					item.UpdateUIRequired = true;
				}
			}
			return result;
		}

		private void MenuManagers_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			_selectedManager = (BarManager)(_sourceComponent.Site.Container.Components[MenuManagers.Text]);

			if(_selectedManager != null)
			{
				//Remove all the category names from the list.
				Categories.Items.Clear();
				//Add the known category names from the selected barManager
				foreach(string category in _selectedManager.Categories)
				{
					Categories.Items.Add(category);
				}
			}
		}

		private void OK_Button_Click(object sender, System.EventArgs e)
		{
			if(_selectedManager == null)
				return;
	
			string categoryName = this.Categories.Text;
			if(!_selectedManager.Categories.Contains(categoryName))
			{
				//Add this category to the selected manager.
				_selectedManager.Categories.Add(categoryName);
			}
			int categoryIndex = _selectedManager.Categories.IndexOf(categoryName);

			System.Collections.ArrayList commandList = new System.Collections.ArrayList();

			foreach (System.ComponentModel.IComponent component in this._sourceComponent.ActivationPipeline)
			{
				if(component is Agent)	
				{		
					//Get the command information from the Agent.
					object[] allAttributes = component.GetType().GetCustomAttributes(typeof(AgentTargetsAttribute), true);
					if(allAttributes != null && allAttributes.Length == 1)
					{
						System.Collections.ArrayList attributeList = ((AgentTargetsAttribute)allAttributes[0]).TargetList;
						foreach(string command in attributeList)
						{
							BarItem item = new BarItem();
							if(ConfigureItem(item, component, command, categoryIndex))
							{
								if(TestItem(commandList, item))
									commandList.Add(item);
							}
						}
					}
				}
			}

			foreach(IComponent comp in commandList.ToArray())
			{
				//Add the commands to the designer container
				object existingComp = _sourceComponent.Site.Container.Components[((BarItem) comp).ID];
				if(existingComp == null)
				{
					_sourceComponent.Site.Container.Add(comp, ((BarItem) comp).ID);
				}
				else
				{
					commandList.Remove(comp);
				}
			}

			//add them to the selected manager in a cumulative way.
			System.Collections.ArrayList allItems = new System.Collections.ArrayList();
			foreach(object item in _selectedManager.Items)
			{
				allItems.Add(item);
			}
			allItems.AddRange(commandList);
			_selectedManager.Items.Clear();
			_selectedManager.Items.AddRange(allItems);

			this.Close();
		}

		private void Cancel_Button_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
	}
}
