/*
 * Builds the remoting URIs and URLs under which targets are exposed, and registers the server
 * channel that serves them. The base class forms the object URI. LocalPipeUrlBuilder prefixes that
 * URI with a pipe URL and registers a named-pipe server channel, using the configured pipe name
 * for both the "name" and "pipe" properties.
 */
using System.Collections.Specialized;
using System.Globalization;
using System.Runtime.InteropServices;
using Sage.Diagnostics;
using Sage.Remoting;

namespace Sage.ServiceHost
{
	abstract internal class UrlBuilder
	{
		public string GetTargetUri( string msgId, string targetId )
		{
			// For example, msgId "Print" and targetId "HOST_12_34" give "Print_HOST_12_34.rem".
			return string.Format( CultureInfo.InvariantCulture, "{0}_{1}.rem", msgId, targetId );
		}

		public abstract string GetTargetUrl( string msgId, string targetId );

		public abstract void RegisterServerChannel();
	}

	internal class LocalPipeUrlBuilder : UrlBuilder
	{
		public LocalPipeUrlBuilder()
		{ }

		public override string GetTargetUrl( string msgId, string targetId )
		{
			return string.Format( CultureInfo.InvariantCulture, "pipe://{0}/{1}", PipeName, GetTargetUri( msgId, targetId ) );	
		}

		public override void RegisterServerChannel()
		{
			InfoTrace.WriteLine( this, "PipeName={0}", PipeName );

			ListDictionary channelProperties = new ListDictionary();
			channelProperties.Add( "name", PipeName );
			channelProperties.Add( "pipe", PipeName );

			ChannelRegistrar channelRegistrar = new ChannelRegistrar();
			channelRegistrar.RegisterServer( ChannelType.NamedPipe, channelProperties );
		}


		private string PipeName
		{
			get
			{
				// The configured pipe name is read on first use and cached. A null result is read
				// again on the next access.
				if( _pipeName == null )
					_pipeName = Config.ProxyServerPipeName;

				return _pipeName;
			}
		}


		private string _pipeName;
	}
}
