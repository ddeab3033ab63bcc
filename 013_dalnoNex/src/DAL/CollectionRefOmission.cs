using VBA;

namespace dalnoNex.DAL
{
    // The interop VBA.Collection let C# callers leave out "ref" on Add (CDALSqlServer does);
    // this gives the same call on the VBA.Collection replacement.
    internal static class CollectionRefOmission
    {
        internal static void Add(this Collection c, object Item, object Key, object Before, object After)
        {
            c.Add(ref Item, ref Key, ref Before, ref After);
        }
    }
}
