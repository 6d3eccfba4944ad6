using System;
using Microsoft.Win32;

namespace Sage.Configuration
{
	/// <summary>
	/// Where a keyed value set is kept.
	/// </summary>
	public enum DataScope
	{
		LocalMachine,
		CurrentUser
	}

	/// <summary>
	/// Named string values grouped in sections.
	/// </summary>
	public interface IKeyedValues
	{
		bool Contains(string section, string name);
		string GetValue(string section, string name);
	}

	/// <summary>
	/// Keyed value sets kept in the registry (under Mono, Mono's own registry files):
	/// key Software\Sage\&lt;application&gt;\&lt;set&gt;\&lt;section&gt;, one value per name.
	/// </summary>
	public sealed class DataRegistry
	{
		private DataRegistry() {}

		public static IKeyedValues OpenKeyedValueSet(DataScope scope, string application, string set)
		{
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(application, "application", "DataRegistry");
			Sage.Diagnostics.ArgumentValidator.ValidateNonEmptyString(set, "set", "DataRegistry");
			RegistryKey root = scope == DataScope.LocalMachine ? Registry.LocalMachine : Registry.CurrentUser;
			return new RegistryKeyedValues(root, @"Software\Sage\" + application + @"\" + set);
		}

		private sealed class RegistryKeyedValues : IKeyedValues
		{
			private readonly RegistryKey _root;
			private readonly string _keyPath;

			public RegistryKeyedValues(RegistryKey root, string keyPath)
			{
				_root = root;
				_keyPath = keyPath;
			}

			public bool Contains(string section, string name)
			{
				return GetValue(section, name) != null;
			}

			/// <summary>
			/// The value as a string, or null when the section or name is not there.
			/// </summary>
			public string GetValue(string section, string name)
			{
				using (RegistryKey key = _root.OpenSubKey(_keyPath + @"\" + section))
				{
					object value = key != null ? key.GetValue(name) : null;
					return value != null ? Convert.ToString(value) : null;
				}
			}
		}
	}
}
