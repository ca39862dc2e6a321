// Stand-in for the Scripting Runtime's Dictionary (ProgId "Scripting.Dictionary"), as 002 uses it late
// bound: keys compared as they are (binary), kept in the order they were added. Reading the Item of a
// missing key adds the key with an empty value; setting it adds or replaces; Add of a present key and
// Remove of a missing one fail.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace Scripting
{
    [ProgId("Scripting.Dictionary")]
    public class Dictionary
    {
        private readonly Dictionary<object, LinkedListNode<KeyValuePair<object, object>>> index = new Dictionary<object, LinkedListNode<KeyValuePair<object, object>>>();
        private readonly LinkedList<KeyValuePair<object, object>> items = new LinkedList<KeyValuePair<object, object>>();

        public object this[object Key]
        {
            get
            {
                if (!index.ContainsKey(Key)) Add(Key, null);
                return index[Key].Value.Value;
            }
            set
            {
                if (index.ContainsKey(Key)) index[Key].Value = new KeyValuePair<object, object>(Key, value);
                else Add(Key, value);
            }
        }

        public bool Exists(object Key)
        {
            return index.ContainsKey(Key);
        }

        public void Add(object Key, object Item)
        {
            if (index.ContainsKey(Key)) throw new ArgumentException("This key is already associated with an element of this collection: " + Key);
            index.Add(Key, items.AddLast(new KeyValuePair<object, object>(Key, Item)));
        }

        public void Remove(object Key)
        {
            if (!index.ContainsKey(Key)) throw new ArgumentException("Element not found: " + Key);
            items.Remove(index[Key]);
            index.Remove(Key);
        }

        public object[] Keys()
        {
            return items.Select(i => i.Key).ToArray();
        }
    }
}
