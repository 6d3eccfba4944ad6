/*
 * Declares a sender-and-EventArgs callback signature for navigation bar events.
 */
namespace Sage.Windows.Forms.Controls.WizardComponent
{
	using System;

	public delegate void NavigationBarEventHandler (object sender, EventArgs e);
}
