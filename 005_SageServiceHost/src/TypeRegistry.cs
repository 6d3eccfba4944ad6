using System.IO;
using Sage.Activation;

namespace Sage.ServiceHost
{
	/// <summary>
	/// The configured proxy types: Sage.ServiceHost.Proxy.TypeRegistry.xml beside this assembly.
	/// </summary>
	internal sealed class TypeRegistry
	{
		private TypeRegistry() {}

		public static TypeFactoryReader ProxyTypeFactoryReader
		{
			get
			{
				string folder = Path.GetDirectoryName(typeof(TypeRegistry).Assembly.Location);
				return new TypeFactoryReader(Path.Combine(folder, "Sage.ServiceHost.Proxy.TypeRegistry.xml"));
			}
		}
	}
}
