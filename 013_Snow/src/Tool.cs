/*
 * Undo records and property-grid helpers. Each Revoke subclass undoes one change in Fallback and
 * returns the record that would redo it: RevokeModify restores a serialized snapshot, RevokeAdd
 * removes an added entity, and RevokeRemove reinserts one at its old index. RevokeList groups the
 * records of one step with the view matrix and zoom, and Pop replays them newest first into a new
 * list of inverses.
 */
namespace Snow
{
    using Grand;
    using System;
    using System.ComponentModel;
    using System.Reflection;

    public class Revoke
    {
        internal Entity entity;

        internal Revoke()
        {
        }

        /// <summary>
        /// The base record changes nothing, and its inverse is another empty record.
        /// </summary>
        internal virtual Revoke Fallback(SnowDraw doc)
        {
            return new Revoke();
        }

        /// <summary>
        /// Serializes an entity to bytes through SnowFile and calls Created on it after writing,
        /// the same way the RevokeModify snapshot constructor does.
        /// </summary>
        public static byte[] GetArray(Entity e)
        {
            byte[] re;
            SnowFile f = new SnowFile();
            e.WriteFiele(f);
            e.Created();
            re = f.GetBuffer();
            f.Close();
            IDisposable d = f as IDisposable;
            if (d != null)
            {
                d.Dispose();
            }
            return re;
        }
    }

    public class RevokeModify : Revoke
    {
        internal byte[] Data;

        public RevokeModify(Entity e, byte[] dt)
        {
            entity = e;
            Data = dt;
        }

        public RevokeModify(Entity e)
        {
            entity = e;
            SnowFile f = new SnowFile();
            e.WriteFiele(f);
            e.Created();
            Data = f.GetBuffer();
            f.Close();
            (f as IDisposable).Dispose();
        }

        internal override Revoke Fallback(SnowDraw doc)
        {
            // The current state is captured first, so the returned record can put it back after
            // Data is read into the entity.
            RevokeModify rev = new RevokeModify(entity);
            SnowFile ff = new SnowFile(Data);
            entity.ReadFiele(ff);
            entity.CreatedEvent();
            ff.Close();
            (ff as IDisposable).Dispose();
            return rev;
        }
    }

    internal class RevokeList: System.Collections.Generic.List<Revoke>
    {
        public Matrax3d modelMatrax;
        public double ZoomNum;

        public RevokeList(Matrax3d m, double z)
        {
            this.modelMatrax = m;
            this.ZoomNum = z;
        }

        public RevokeList Pop(SnowDraw doc)
        {
            // An empty list yields null rather than an empty list.
            if (Count == 0) return null;
            RevokeList re = new RevokeList(this.modelMatrax, this.ZoomNum);
            // Walking from the last record back undoes changes newest first; the inverses land in
            // re in that reversed order, so popping re replays them in the original order.
            for (int i = this.Count - 1; i >= 0; i--)
            {
                re.Add(this[i].Fallback(doc));
            }
            return re;
        }

    }

    internal class RevokeAdd : Revoke
    {
        internal RevokeAdd(Entity e)
        {
            entity = e;
        }
        internal override Revoke Fallback(SnowDraw doc)
        {
            // A negative index from Revoke_Remove gives an empty record, so nothing is reinserted
            // on redo.
            int index = doc.Revoke_Remove(entity);
            Revoke rev;
            if (index < 0)
            {
                rev = new Revoke();
            }
            else
            {
                rev = new RevokeRemove(entity, index);
            }

            return rev;
        }
    }

    internal class RevokeRemove : Revoke
    {
        internal int Index;
        internal RevokeRemove(Entity e, int i)
        {
            entity = e;
            Index = i;
        }

        internal override Revoke Fallback(SnowDraw doc)
        {
            // The entity goes back at its recorded index, and the inverse removes it again.
            doc.Revoke_AddEntity(entity, Index);
            return new RevokeAdd(entity);
        }

    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Class, AllowMultiple = false)]
    public class EntityAttribute : Attribute
    {
        public bool Matching = false;
        public int Mark = 0;

        public EntityAttribute()
        {
            Matching = false;
        }
    }

    internal class WuliliangConverter : StringConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public void GetListAll(Entity e, System.Collections.Generic.List<string> ls)
        {
            if (e.Doc() != null)
            {
                System.Type type = e.Doc().GetType();
                System.Type[] types = new System.Type[] { typeof(System.Collections.Generic.List<string>) };
                // Looks up a public GetListAll(List<string>) on the document's runtime type; if
                // there is no such method or no document, the list stays empty.
                MethodInfo method = type.GetMethod("GetListAll", types);
                if (method != null)
                {
                    object[] ps = new object[] { ls };
                    method.Invoke(e.Doc(), ps);
                }
            }
        }

        public override System.ComponentModel.TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            Entity et = (Entity)context.Instance;
            System.Collections.Generic.List<string> ts = new System.Collections.Generic.List<string>();
            GetListAll(et, ts);
            return new StandardValuesCollection(ts.ToArray());
        }

        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            // Exclusive, so the grid offers only the listed values.
            return true;
        }
    }
}
