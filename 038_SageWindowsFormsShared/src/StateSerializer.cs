/*
 * Wraps a NamedPropertyStorage so property names are namespaced by an optional instance id and
 * scope id. Several callers can then keep separate values in one store. Writes persist only when
 * Save is called. Close disposes the storage, so no reads or writes should follow it.
 */
using System;
using System.Windows.Forms;

using Sage.Configuration;

namespace Sage.Windows.Forms.Shared
{
	internal sealed class StateSerializer
	{
		private NamedPropertyStorage _storage;
		
		internal StateSerializer(string storeName)
			: this(storeName, null) 
		{}
		
		internal StateSerializer(string storeName, string instanceId)
			: this(storeName, instanceId, null) {}

		// generated prefix for property names based on instance and window ids
		private string _propertyPrefix = string.Empty;

		internal StateSerializer(string storeName, string instanceId, string scopeId)
		{
			_propertyPrefix = CreatePropertyPrefix(instanceId, scopeId);
			// SaveOnDemand means WriteProperty changes persist only when Save is called.
			_storage = new NamedPropertyStorage(storeName, SavePolicy.SaveOnDemand);
		}
		
		internal void WriteProperty(string prop, string val)
		{
			_storage.WriteProperty(BuildPropName(prop), val);
		}

		internal string ReadProperty(string prop)
		{
			return _storage.ReadProperty(BuildPropName(prop));
		}

		internal void Save()
		{
			_storage.Save();
		}

		internal void Close()
		{
			_storage.Dispose();
		}

		// private methods                

		private static string CreatePropertyPrefix(string instanceId, string scopeId)
		{
			string prefix = String.Empty;
			if (instanceId != null && instanceId.Length > 0)
			{
				prefix = instanceId;
			}
			
			if (scopeId != null && scopeId.Length > 0)
			{
				// Instance "A" with scope "B" gives "A:B". Scope alone gives "B". Neither gives an
				// empty prefix.
				prefix = (prefix.Length > 0) ? prefix + ":" + scopeId : scopeId;
			}

			return prefix; 
		}

		private string BuildPropName(string propName)
		{
			// With prefix "A:B", "Width" becomes "A:B:Width". An empty prefix leaves the name
			// unchanged.
			return (_propertyPrefix.Length > 0) ? _propertyPrefix + ":" + propName : propName;
		}
	}
}
