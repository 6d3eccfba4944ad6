/*
 * Read-only description of one move: its source and destination connections, their command types,
 * a command, a table ID and database information as XML.
 */
using System.Xml;

using Sage.AOF;
using Sage.Data.AOF;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Move data class definition.
	/// </summary>
	public interface IMoveData
	{
		IConnectionInfo Source
		{
			get ;
		}

		IConnectionInfo Destination
		{
			get ;
		}

		string SourceCommandType
		{
			get ;
		}

		string DestinationCommandType
		{
			get ;
		}

		string Command
		{
			get ;
		}

		string TableID
		{
			get ;
		}

		XmlDocument DatabaseInformation
		{
			get ;
		}
	}
}
