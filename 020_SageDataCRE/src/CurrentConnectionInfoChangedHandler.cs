/*
 * Defines the handler signature: a sender object plus CurrentConnectionInfoChangedEventArgs.
 */
using System;

namespace Sage.Data.CRE
{
	public delegate void CurrentConnectionInfoChangedHandler(Object sender, CurrentConnectionInfoChangedEventArgs args);
}
