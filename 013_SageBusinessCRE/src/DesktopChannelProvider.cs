using Sage.Diagnostics;
using Sage.Messaging;

namespace Sage.Business.CRE
{
    /// <summary>
    /// Summary description for DesktopChannelProvider.
    /// </summary>
    internal sealed class DesktopChannelProvider
    {
        /// <summary>
        /// Returns null unless the "EVENT" board is a proxy that actually wraps an inner board.
        /// Callers must treat null as meaning that events are not posted.
        /// </summary>
        internal static IMessageBoard GetBroadcastChannel()
        {
            // Get the board provider from TsMessaging's providers
            //
            IMessageBoardProvider boardProvider = new RequiredMessageBoardProvider();

            // Need access to our EventDeliveryBoard, which is pretty restricted at this point and doesn't
            // look like it's going to change.  Get it from the provider with the appropriate channel tag.
            //
            IMessageBoard messageBoard = boardProvider.GetMessageBoard("EVENT");

            // We only really care if we're connected.  If not, then return null so we just won't ever attempt
            // to post events.
            //
            IMessageBoardProxy proxy = messageBoard as IMessageBoardProxy;
            if (proxy == null || !proxy.HasInnerMessageBoard)
            {
                messageBoard = null;
            }

            return messageBoard;
        }
    }
}
