/*
 * Sets up a DesktopMessageBoardCommandAgent with a board name and a message descriptor and
 * activates it on a new WorkingSet; with no assertions, the test passes unless activation throws.
 */
using NUnit.Framework;
using Sage.Messaging;
using Sage.AOF;
using Sage.Business.Shared;

namespace Sage.Business.Shared.Tests
{
	[TestFixture]
	public class Test_DesktopMessageBoardCommandAgent
	{
		[Test]
		public void Test_PostMessage()
		{
			WorkingSet ws = new WorkingSet();

			DesktopMessageBoardCommandAgent agent = new DesktopMessageBoardCommandAgent();
			agent.MessageBoardName =  "EVENT";
			agent.Message = "<MessageTypeDescriptor MessageId='FileIO.WriteHeader.APM'/>";
			agent.Activate( ws );
		}
	}
}
