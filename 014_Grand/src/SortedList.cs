/*
 * Keeps a list in comparer order on top of a private List<T>. Add places each item after any items
 * that compare equal to it. IndexOf, Contains and Remove locate an item by binary search plus an
 * equality check within the run of equal-comparing items. Enumeration, CopyTo and the indexer read
 * in sorted order, while positional Insert and index assignment throw NotSupportedException, since
 * a placed item could break the order.
 */
using System;
using System.Collections;

namespace Grand
{
    public partial class SortedList<T> : System.Collections.Generic.IList<T>
    {
        readonly System.Collections.Generic.IComparer<T> comparer;
        public SortedList(System.Collections.Generic.IComparer<T> comparer)
        {
            this.comparer = comparer;
        }

        /// <summary>
        /// Comparer&lt;T&gt;.Default throws at comparison time when T implements neither
        /// IComparable&lt;T&gt; nor IComparable.
        /// </summary>
        public SortedList()
            : this(System.Collections.Generic.Comparer<T>.Default)
        {
        }

        public void Insert(int index, T item)
        {
            throw new NotSupportedException();
        }

        public void RemoveAt(int index)
        {
            // Removing any position keeps the rest sorted, so this is allowed while Insert is not.
            mList.RemoveAt(index);
        }

        public T this[int index]
        {
            get
            {
                return mList[index];
            }
            set
            {
                throw new NotSupportedException();
            }
        }

        public void Add(T item)
        {
            // Fast path: an item not smaller than the last one is appended without searching, e.g.
            // adding 7 to [1, 3, 5].
            if (mList.Count == 0 || comparer.Compare(item, mList[mList.Count - 1]) >= 0)
            {
                mList.Add(item);
                return;
            }
            int index = mList.BinarySearch(item, comparer);
            if (index < 0)
            {
                // A negative result is the bitwise complement of the insertion point: adding 4 to
                // [1, 3, 5] gives -3, and ~(-3) = 2.
                mList.Insert(~index, item);
                return;
            }
            // BinarySearch may land on any equal item, so the index is pushed past the whole run.
            // Adding 3 to [1, 3, 3, 5] inserts at 3, after the existing 3s, which keeps equal
            // items in insertion order.
            index++;
            while (index < mList.Count && comparer.Compare(item, mList[index]) == 0)
            {
                index++;
            }
            mList.Insert(index, item);
        }

        private void Add2(int start, int count, T item)
        {
            if (count <= 10)
            {
                int end = start + count;
                for (int i = start; i < end; ++i)
                {
                    if(comparer.Compare(item, mList[i]) >= 0)
                    {
                        mList.Insert(i, item);
                        return;
                    }
                }
                mList.Insert(end - 1, item);
            }
        }

        /// <summary>
        /// Finds an equal-comparing run by binary search, then the item itself within it.
        /// </summary>
        public int IndexOf(T item)
        {
            int i = mList.BinarySearch(item, comparer);
            if (i < 0)
                return -1;
            // Steps back to the first equal-comparing item, since BinarySearch may land in the
            // middle of the run.
            while (i > 0 && comparer.Compare(item, mList[i - 1]) == 0)
                i--;
            for (; i < mList.Count && comparer.Compare(item, mList[i]) == 0; i++)
            {
                // Items that compare equal but are not Equal are skipped, so Remove deletes only
                // an item equal by default equality, the first one in the run.
                if (System.Collections.Generic.EqualityComparer<T>.Default.Equals(item, mList[i]))
                    return i;
            }
            return -1;
        }

        public void Clear()
        {
            mList.Clear();
        }
        public bool Contains(T item)
        {
            var index = IndexOf(item);
            return index >= 0;
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            mList.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return mList.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }
        public bool Remove(T item)
        {
            int index = IndexOf(item);
            if (index < 0)
            {
                return false;
            }
            mList.RemoveAt(index);
            return true;
        }

        public System.Collections.Generic.IEnumerator<T> GetEnumerator()
        {
            // Enumerates the inner list directly; adding or removing during enumeration makes
            // List<T>'s enumerator throw.
            return mList.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return mList.GetEnumerator();
        }

        private readonly System.Collections.Generic.List<T> mList = new System.Collections.Generic.List<T>();
    }

}
