// Replacement for VBA.Collection of the VB6 runtime and the VBACollectionFactory COM library:
// a 1-based collection with optional case-insensitive string keys, over Microsoft.VisualBasic.Collection.
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

namespace VBA
{
    public interface _Collection : IEnumerable
    {
        object Item(ref object Index);
        void Add(ref object Item, [Optional] ref object Key, [Optional] ref object Before, [Optional] ref object After);
        int Count();
        void Remove(ref object Index);
    }

    public class Collection : _Collection
    {
        private readonly Microsoft.VisualBasic.Collection _items = new Microsoft.VisualBasic.Collection();

        private static object Given(object value)
        {
            return value is Missing ? null : value;
        }

        public object Item(ref object Index)
        {
            return _items[Index];
        }

        // The default member, so that coll(key) in Visual Basic reads Item(key).
        [System.Runtime.CompilerServices.IndexerName("Value")]
        public object this[object Index]
        {
            get { return _items[Index]; }
        }

        public void Add(ref object Item, [Optional] ref object Key, [Optional] ref object Before, [Optional] ref object After)
        {
            object key = Given(Key);
            _items.Add(Item, key == null ? null : key.ToString(), Given(Before), Given(After));
        }

        public int Count()
        {
            return _items.Count;
        }

        public void Remove(ref object Index)
        {
            if (Index is string)
                _items.Remove((string)Index);
            else
                _items.Remove(System.Convert.ToInt32(Index));
        }

        public IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }
}

namespace VBACollectionFactory
{
    public interface _CollectionFactory
    {
        VBA.Collection NewVBACollection();
    }

    [ComImport, Guid("6D2B2F5E-4C1A-4E2B-9A63-0C5D8B7E1F01"), CoClass(typeof(CollectionFactoryClass))]
    public interface CollectionFactory : _CollectionFactory
    {
    }

    public class CollectionFactoryClass : CollectionFactory
    {
        public VBA.Collection NewVBACollection()
        {
            return new VBA.Collection();
        }
    }
}
