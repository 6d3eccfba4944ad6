namespace Sage.Business.CRE
{
    /// <summary>
    /// Binds message IDs to the event board.
    /// </summary>
    internal sealed class Messages
    {
        public Messages()
        {
        }

        /// <summary>
        /// Message ID posted to the event board when custom descriptions change.
        /// </summary>
        internal static readonly string CustomDescriptionsChanged = "CustomDescriptions.Changed";
    }
}
