using System;
using Sage.Remoting;

namespace Sage.UI.AppShell
{
	/// <summary>
	/// A program's link to a running AppShell instance on this machine, found by the instance's
	/// ID; reads the data the instance shares (its GlobalDataStore).
	/// </summary>
	public class AppShellInstanceProxy
	{
		private GlobalDataStore _store;

		public void Connect(string id)
		{
			new ChannelRegistrar().RegisterClient(ChannelType.Pipe);
			_store = (GlobalDataStore)Activator.GetObject(typeof(GlobalDataStore), GlobalDataStore.Url(id));
		}

		/// <summary>
		/// The instance's value of name; an ArgumentException when it holds none, a
		/// RemotingException when no instance of the ID runs.
		/// </summary>
		public object GetData(string name)
		{
			return _store.GetData(name);
		}
	}
}
