// Stand-in for Interop.tsComUtils (COM utility type library): IPair, a name with a value, and
// IPairCollection, pairs kept in the order added.
using System.Collections;

namespace Interop.tsComUtils
{
    public interface IPair
    {
        string Name { get; }

        string Value { get; }
    }

    public interface IPairCollection : IEnumerable
    {
        int Count { get; }
    }

    public class PairClass : IPair
    {
        public PairClass(string name, string value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; }

        public string Value { get; }
    }

    public class PairCollectionClass : IPairCollection
    {
        private readonly ArrayList _pairs = new ArrayList();

        public int Count => _pairs.Count;

        public void Add(string name, string value)
        {
            _pairs.Add(new PairClass(name, value));
        }

        public IEnumerator GetEnumerator()
        {
            return _pairs.GetEnumerator();
        }
    }
}
