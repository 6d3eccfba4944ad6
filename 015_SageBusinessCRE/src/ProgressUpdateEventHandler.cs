using System;

namespace Sage.Business.CRE
{

	/// <summary>
	/// Delegate used to update the progress bar.
	/// </summary>
	public delegate void ProgressUpdateEventHandler(object sender, ProgressUpdateEventArgs e) ;

}
