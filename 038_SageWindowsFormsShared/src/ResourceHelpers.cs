using System.IO;
using System.Drawing;
using System.Reflection;

namespace Sage.Windows.Forms.Shared
{
	/// <summary>
	/// Helpers for loading embedded resources.
	/// </summary>
	public class ResourceHelpers
	{
		public static Image LoadImageFromResource(Assembly thisExe, string resourceName) 
		{
			Image img = null;

			if (thisExe != null) 
			{
				// GetManifestResourceStream returns null for an unknown name, and then null is
				// returned in place of an image.
				Stream stream = thisExe.GetManifestResourceStream(resourceName);

				// At this point, 'stream' either points to a valid stream, or null if the resource
				// name does not exist.  Therefore, we should provide some defensive code to handle
				// either situation.
				if(stream != null) img = Image.FromStream(stream);
			}
			return img;
		}
	}
}
