/*
 * Provides a growable array of Entity references: _items is the backing store and only its first
 * _size slots are live. Add and Insert grow it through EnsureCapacity. Removal shifts later
 * entries down and nulls the freed slot, so the array keeps no stale reference. Add rejects null
 * while Insert and the indexer setter accept it, which is why Contains can search for null.
 */
using System;
using System.Collections.Generic;

namespace Snow
{
    public class EntityList : IEntitySet
    {
        private Entity[] _items;
        private int _size;

        public EntityList()
        {
            _items = new Entity[0];
        }

        public EntityList(int capacity)
        {
            if (capacity < 0)
            {
                throw new Exception("初始化容量不能小于0");
            }
            _items = new Entity[capacity];
        }

        public Entity this[int index]
        {
            get
            {
                // Indexes at or past _size throw even when the backing array is larger.
                if (index >= _size)
                {
                    throw new ArgumentOutOfRangeException("index", "索引操出范围");
                }
                return _items[index];
            }
            set
            {
                if (index >= _size)
                {
                    throw new ArgumentOutOfRangeException("index", "索引操出范围");
                }
                _items[index] = value;
            }
        }

        public int Count
        {
            get { return _size; }
        }

        public void Add(Entity e)
        {
            if (e == null)
            {
                throw new ArgumentException("不能往EntityList中添加空对象");
            }
            if (_size == _items.Length)
            {
                EnsureCapacity(_size + 1);
            }
            _items[_size++] = e;
        }

        /// <summary>
        /// A null argument is matched by scanning the live slots for null. Otherwise
        /// EqualityComparer&lt;Entity&gt;.Default compares through Entity's Equals.
        /// </summary>
        public bool Contains(Entity e)
        {
            if (e == null)
            {
                for (int i = 0; i < _size; i++)
                {
                    if (_items[i] == null)
                    {
                        return true;
                    }
                }
                return false;
            }
            EqualityComparer<Entity> comparer = EqualityComparer<Entity>.Default;
            for (int i = 0; i < _size; i++)
            {
                if (comparer.Equals(_items[i], e))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Nulls the used slots but keeps the array, so Capacity is unchanged.
        /// </summary>
        public void Clear()
        {
            if (_size > 0)
            {
                Array.Clear(_items, 0, _size);
                _size = 0;
            }
        }

        public int IndexOf(Entity e)
        {
            // Searches only the first _size slots, so the null padding past the count is never
            // matched.
            return Array.IndexOf(_items, e, 0, _size);
        }

        public void Insert(int index, Entity e)
        {
            if (index > _size)
            {
                throw new ArgumentOutOfRangeException("index", "索引操出范围");
            }
            if (_size == _items.Length)
            {
                EnsureCapacity(_size + 1);
            }
            // Shifts the entries from index onward one slot right to open a gap. Inserting at
            // _size appends without copying.
            if (index < _size)
            {
                Array.Copy(_items, index, _items, index + 1, _size - index);
            }
            _items[index] = e;
            _size++;
        }

        /// <summary>
        /// Removes only the first match and ignores an entity that is not present.
        /// </summary>
        public void Remove(Entity e)
        {
            int index = IndexOf(e);
            if (index >= 0)
            {
                RemoveAt(index);
            }
        }

        public void RemoveAt(int index)
        {
            if (index >= _size)
            {
                throw new ArgumentOutOfRangeException("index", "索引操出范围");
            }
            // After the count drops, the entries after index shift left by one and the old last
            // slot is nulled.
            _size--;
            if (index < _size)
            {
                Array.Copy(_items, index + 1, _items, index, _size - index);
            }
            _items[_size] = null;
        }

        public int Capacity
        {
            get { return _items.Length; }
            // Resizes to exactly value and copies the live entries across. Setting 0 gives an
            // empty array, and any value below Count throws.
            set
            {
                if (value != _items.Length)
                {
                    if (value < _size)
                    {
                        throw new Exception("不能设置EntityList的容量小于实际容量");
                    }
                    if (value > 0)
                    {
                        Entity[] items = new Entity[value];
                        if (_size > 0)
                        {
                            Array.Copy(_items, 0, items, 0, _size);
                        }
                        _items = items;
                        return;
                    }
                    _items = new Entity[0];
                }
            }
        }

        private void EnsureCapacity(int min)
        {
            if (_items.Length < min)
            {
                // Growth goes 0 to 4, then doubles (4, 8, 16). If doubling still falls short of
                // min, min is used instead.
                int num = _items.Length == 0 ? 4 : _items.Length * 2;
                if (num < min)
                {
                    num = min;
                }
                Capacity = num;
            }
        }
    }
}
