using System.Collections;

namespace Sage.Presentation.CRE
{
	/// <summary>
	/// The table set resolvers of a ResolverAgent, resolved in the order added.
	/// </summary>
	public class ResolverCollection : CollectionBase
	{
		public ResolverCollection()
		{
		}

		public TableSetResolver this[int index]
		{
			get { return (TableSetResolver)List[index]; }
		}

		public int Add(TableSetResolver resolver)
		{
			return List.Add(resolver);
		}
	}
}
