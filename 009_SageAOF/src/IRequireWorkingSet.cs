using Sage.Messaging;

namespace Sage.AOF
{
	/// <summary>
	/// Interface that must be implemented by a class that requires a WorkingSet
	/// </summary>
	public interface IRequireWorkingSet
    {
        /// <summary>
        /// Gets/Sets the working set.
        /// </summary>
		WorkingSet WorkingSet
        {
            // Consumers receive the WorkingSet instance explicitly through this property, since
            // values are shared only by passing the set around.
            get;
            set;
        }
    }
}
