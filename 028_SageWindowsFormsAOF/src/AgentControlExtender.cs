using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Sage.Windows.Forms.AOF
{
	/// <summary>
	/// Gives the controls of a form (and grids) the data they show: ColumnName (the field of the
	/// table), MappingName (its name in the query), TableName (the table bound) and
	/// SourceTableName (the table whose metadata describes the field), as the control
	/// initialization and grid agents read them. Its navigation buttons move the records of
	/// their table: the buttons of NextButtons to the next record, of PreviousButtons to the
	/// previous one.
	/// </summary>
	[ProvideProperty("ColumnName", typeof(IComponent))]
	[ProvideProperty("MappingName", typeof(IComponent))]
	[ProvideProperty("TableName", typeof(IComponent))]
	[ProvideProperty("SourceTableName", typeof(IComponent))]
	[ToolboxItem(true)]
	public class AgentControlExtender : Component, IExtenderProvider
	{
		private Hashtable _extended = new Hashtable();
		private NavigationButtonCollection _nextButtons;
		private NavigationButtonCollection _previousButtons;

		public AgentControlExtender()
		{
			_nextButtons = new NavigationButtonCollection(this, 1);
			_previousButtons = new NavigationButtonCollection(this, -1);
		}

		public AgentControlExtender(IContainer container) : this()
		{
			container.Add(this);
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public NavigationButtonCollection NextButtons
		{
			get { return _nextButtons; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public NavigationButtonCollection PreviousButtons
		{
			get { return _previousButtons; }
		}

		public bool CanExtend(object extendee)
		{
			return extendee is Control;
		}

		#region Extended properties
		[DefaultValue(null), Category("Data")]
		public string GetColumnName(IComponent component)
		{
			return Info(component, false).ColumnName;
		}

		public void SetColumnName(IComponent component, object value)
		{
			Info(component, true).ColumnName = AsText(value);
		}

		[DefaultValue(null), Category("Data")]
		public string GetMappingName(IComponent component)
		{
			return Info(component, false).MappingName;
		}

		public void SetMappingName(IComponent component, object value)
		{
			Info(component, true).MappingName = AsText(value);
		}

		[DefaultValue(null), Category("Data")]
		public string GetTableName(IComponent component)
		{
			return Info(component, false).TableName;
		}

		public void SetTableName(IComponent component, string value)
		{
			Info(component, true).TableName = value;
		}

		[DefaultValue(null), Category("Data")]
		public string GetSourceTableName(object component)
		{
			return Info(component, false).SourceTableName;
		}

		public void SetSourceTableName(IComponent component, object value)
		{
			Info(component, true).SourceTableName = AsText(value);
		}
		#endregion

		/// <summary>
		/// Moves the records of the table step records on, through the bindings of the controls
		/// extended with that table.
		/// </summary>
		internal void Navigate(string table, int step)
		{
			ArrayList moved = new ArrayList();
			foreach (DictionaryEntry entry in _extended)
			{
				Control control = entry.Key as Control;
				ExtendedInfo info = (ExtendedInfo)entry.Value;
				if (control == null || info.TableName != table)
					continue;
				foreach (Binding binding in control.DataBindings)
				{
					BindingManagerBase manager = binding.BindingManagerBase;
					if (manager != null && !moved.Contains(manager))
					{
						moved.Add(manager);
						manager.Position = Math.Max(0, Math.Min(manager.Count - 1, manager.Position + step));
					}
				}
			}
		}

		private ExtendedInfo Info(object component, bool create)
		{
			ExtendedInfo info = component == null ? null : (ExtendedInfo)_extended[component];
			if (info == null)
			{
				info = new ExtendedInfo();
				if (create && component != null)
					_extended[component] = info;
			}
			return info;
		}

		private static string AsText(object value)
		{
			return value == null || value is DBNull ? null : value.ToString();
		}

		private class ExtendedInfo
		{
			public string ColumnName;
			public string MappingName;
			public string TableName;
			public string SourceTableName;
		}
	}

	/// <summary>
	/// The navigation buttons of an AgentControlExtender, all moving one way.
	/// </summary>
	public class NavigationButtonCollection : CollectionBase
	{
		private AgentControlExtender _extender;
		private int _step;

		internal NavigationButtonCollection(AgentControlExtender extender, int step)
		{
			_extender = extender;
			_step = step;
		}

		public NavigationButton this[int index]
		{
			get { return (NavigationButton)List[index]; }
		}

		public int Add(IComponent navigationButton)
		{
			return List.Add(navigationButton);
		}

		public void AddRange(NavigationButton[] navigationButtons)
		{
			foreach (NavigationButton button in navigationButtons)
				Add(button);
		}

		protected override void OnValidate(object value)
		{
			if (!(value is NavigationButton))
				throw new ArgumentException("A NavigationButton is expected.");
		}

		protected override void OnInsertComplete(int index, object value)
		{
			((NavigationButton)value).Attach(_extender, _step);
		}
	}

	/// <summary>
	/// A button that moves the records of a table (through the AgentControlExtender whose
	/// NextButtons or PreviousButtons hold it).
	/// </summary>
	[ToolboxItem(false)]
	public class NavigationButton : Component
	{
		private Button _button;
		private string _table = "";
		private AgentControlExtender _extender;
		private int _step;

		public NavigationButton()
		{
		}

		public NavigationButton(IContainer container) : this()
		{
			container.Add(this);
		}

		public Button Button
		{
			get { return _button; }
			set
			{
				if (_button != null)
					_button.Click -= new EventHandler(Button_Click);
				_button = value;
				if (_button != null)
					_button.Click += new EventHandler(Button_Click);
			}
		}

		public string Table
		{
			get { return _table; }
			set { _table = value == null ? "" : value; }
		}

		internal void Attach(AgentControlExtender extender, int step)
		{
			_extender = extender;
			_step = step;
		}

		private void Button_Click(object sender, EventArgs e)
		{
			if (_extender != null)
				_extender.Navigate(_table, _step);
		}
	}
}
