using System;
using System.Collections;
using System.Runtime.Remoting;
using Sage.Remoting;

namespace Sage.UI.AppShell
{
	/// <summary>
	/// The data an AppShell instance shares with the programs it starts, by name: the instance's
	/// ID followed by DataFolder, UserID, Password and so on. An instance serves its store to other
	/// processes with Publish; AppShellInstanceProxy reaches it by the ID.
	/// </summary>
	public class GlobalDataStore : MarshalByRefObject
	{
		private const string ObjectUri = "GlobalDataStore.rem";
		private readonly Hashtable _data = Hashtable.Synchronized(new Hashtable());

		public bool Contains(string name)
		{
			return _data.Contains(name);
		}

		/// <summary>
		/// The value stored under name; a name not stored is an ArgumentException.
		/// </summary>
		public object GetData(string name)
		{
			if (!_data.Contains(name))
			{
				throw new ArgumentException(string.Format("The AppShell holds no data named {0}.", name), "name");
			}
			return _data[name];
		}

		public void SetData(string name, object value)
		{
			_data[name] = value;
		}

		/// <summary>
		/// Serves this store on this machine as the data of the AppShell instance id.
		/// </summary>
		public void Publish(string id)
		{
			Hashtable properties = new Hashtable();
			properties["name"] = properties["pipe"] = PipeName(id);
			new ChannelRegistrar().RegisterServer(ChannelType.Pipe, properties);
			RemotingServices.Marshal(this, ObjectUri, typeof(GlobalDataStore));
		}

		/// <summary>
		/// The store lives as long as its AppShell.
		/// </summary>
		public override object InitializeLifetimeService()
		{
			return null;
		}

		internal static string Url(string id)
		{
			return string.Format("pipe://{0}/{1}", PipeName(id), ObjectUri);
		}

		private static string PipeName(string id)
		{
			return "Sage.UI.AppShell." + id;
		}
	}
}
