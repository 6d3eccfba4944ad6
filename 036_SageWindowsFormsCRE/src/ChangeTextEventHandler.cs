namespace Sage.Windows.Forms.CRE
{
    /// <summary>
	/// Define the delegate (or event handler), which allows
	/// an object to register a method to get called when a 
	/// ChangeText event occurs.
	/// </summary>
	public delegate void ChangeTextEventHandler(object sender, 
			ChangeTextEventArgs e);
}
