using System;

namespace Sage.Business.CRE
{
	/// <summary>
	/// Specifies the current MoveAction
	/// </summary>
	[Serializable]
	public enum MoveAction
	{
		/// <summary>
		/// Reading, Moving and Cleanup are the stages reported in progress updates.
		/// </summary>
		Reading,
		Moving,
		Cleanup,
		// Names of other versions (036's move page).
		Retrieval = Reading, Rolling = Moving
	}
}
