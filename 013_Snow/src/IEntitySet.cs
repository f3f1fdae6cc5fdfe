/*
 * List-like access to a set of entities: indexed get and set, count, add, insert, lookup, and
 * removal by value or by position.
 */
namespace Snow
{
    /// <summary>
    /// 实体集合
    /// </summary>
    public interface IEntitySet
    {
        Entity this[int index] { get; set; }
        int Count { get; }
        void Add(Entity e);
        bool Contains(Entity e);
        void Clear();
        int IndexOf(Entity e);
        void Insert(int index, Entity e);
        void Remove(Entity e);
        void RemoveAt(int index);
    }
}
