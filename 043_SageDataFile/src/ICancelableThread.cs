/*
 * Lets code ask whether its thread has been asked to cancel.
 */
namespace Sage.Data.File {
	public interface ICancelableThread {
		bool HasThreadBeenAskedToCancel();
	}
}
