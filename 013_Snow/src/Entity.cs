/*
 * Base for drawing entities, holding color, layer, visibility, selection state, a cached bound and
 * the owning document as a plain object. Subclasses override Draw, the grip members, Transform and
 * ReadFiele/WriteFiele. The base writes color and then layer, and each subclass shown calls the
 * base first so that read and write orders line up. Copy clones an entity through that
 * serialization round trip. Explode and GetListBoundingBox reuse Draw by passing in Geometry types
 * that collect entities or extents.
 */
namespace Snow
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Reflection;
    using Grand;

    public abstract class Entity
    {
        public static Color DefaultColor = Color.White;
        /// <summary>
        /// Starts as Infinity, and Created resets it to that value.
        /// </summary>
        internal Bound3d Bound = Bound3d.Infinity;
        internal object doc;
        internal bool isSelected;
        public string Layer;
        internal Color mColor;
        public bool Hidden;

        public Entity()
        {
            this.mColor = DefaultColor;
        }

        [Category("图形"), DisplayName("颜色"), EntityAttribute(Matching=true)]
        public Color Color
        {
            get
            {
                return this.mColor;
            }
            set
            {
                this.mColor = value;
            }
        }

        [Category("图形"), TypeConverter(typeof(WuliliangConverter)), EntityAttribute(Matching=true), DisplayName("图层")]
        public string LayerString
        {
            get
            {
                return this.Layer;
            }
            set
            {
                // Stores null and "0" as an empty string and trims any other name. The getter
                // returns Layer unchanged, which may be null.
                this.Layer = ((value == null) || (value == "0")) ? "" : value.Trim();
            }
        }

        public void Created()
        {
            this.Bound = Bound3d.Infinity;
        }

        public virtual void CreatedEvent()
        {
        }

        /// <summary>
        /// Clones the entity by writing it to a SnowFile, rewinding the file and reading it into a
        /// new instance. This requires a parameterless constructor. Fields that are not serialized,
        /// such as doc, are left at their defaults on the copy.
        /// </summary>
        public Entity Copy()
        {
            SnowFile file = new SnowFile();
            this.WriteFiele(file);
            Entity copy = (Entity) Activator.CreateInstance(base.GetType());
            file.Position = 0L;
            copy.ReadFiele(file);
            copy.isSelected = false;
            file.Close();
            IDisposable disposable = file as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
            return copy;
        }

        public virtual void Draw(Geometry g)
        {
        }

        /// <summary>
        /// Draws into an ExplodeGeometry and returns the entities it collected.
        /// </summary>
        public System.Collections.Generic.List<Entity> Explode()
        {
            ExplodeGeometry geometry = new ExplodeGeometry(null);
            this.Draw(geometry);
            return geometry.EntityS;
        }

        public virtual bool Explode(System.Collections.Generic.List<Entity> es)
        {
            return false;
        }

        public virtual bool DoubleClickEdit()
        {
            return false;
        }

        public object Doc()
        {
            return this.doc;
        }

        /// <summary>
        /// Calls the document's public GetBoundingBox(Entity, ref Point3d, ref Point3d) through
        /// reflection. The ref results come back through the parameters array and are copied out
        /// from there. With no document, both points stay unchanged.
        /// </summary>
        public void GetBoundingBox(ref Point3d minPoint, ref Point3d maxPoint)
        {
            if (this.doc != null)
            {
                Type[] types = new Type[] { typeof(Entity), typeof(Point3d).MakeByRefType(), typeof(Point3d).MakeByRefType() };
                MethodInfo method = this.doc.GetType().GetMethod("GetBoundingBox", types);
                object[] parameters = new object[] { this, minPoint, maxPoint };
                method.Invoke(this.doc, parameters);
                minPoint = (Point3d)parameters[1];
                maxPoint = (Point3d)parameters[2];
            }
        }

        public virtual void GetGripPanels(System.Collections.Generic.List<GripPanel> panels)
        {
        }

        public virtual void GetGripPoints(System.Collections.Generic.List<Grip> grips)
        {
        }

        public virtual void MoveGripPoints(Grip g, Vector3d offset)
        {
        }

        /// <summary>
        /// An empty list gives Bound2d.Infinity. UnknownEntity instances are skipped, and the
        /// extents come from what GeometryRegion collects while each entity draws.
        /// </summary>
        public static Bound2d GetListBoundingBox(IList<Entity> es)
        {
            if (es.Count == 0)
            {
                return Bound2d.Infinity;
            }
            GeometryRegion g = new GeometryRegion(null, false);
            foreach (Entity entity in es)
            {
                if (entity.GetType() != typeof(UnknownEntity))
                {
                    entity.Draw(g);
                }
            }
            Point3d lBPoint = g.Bound.LBPoint;
            return new Bound2d(lBPoint.To2d(), g.Bound.RTPoint.To2d());
        }

        /// <summary>
        /// Returns 0 when there is no SnowDraw document. Otherwise it returns the entity's index in
        /// EntityS, which is -1 if the entity is absent.
        /// </summary>
        public int GetOrder()
        {
            if ((this.doc == null) || !(this.doc is SnowDraw))
            {
                return 0;
            }
            return (this.doc as SnowDraw).EntityS.IndexOf(this);
        }

        public virtual bool ReceiveInput(string txt, object data)
        {
            return false;
        }

        public virtual void ReadFiele(SnowFile f)
        {
            this.mColor = f.ReadColor();
            this.Layer = f.ReadString();
        }

        /// <summary>
        /// Assigns a layer only when none is set yet. Only a document whose exact type is SnowDraw
        /// supplies DefaultLayer; any other document gives an empty layer.
        /// </summary>
        internal void setDoc(object sn)
        {
            this.doc = sn;
            if ((sn != null) && (this.Layer == null))
            {
                if (sn.GetType() == typeof(SnowDraw))
                {
                    this.Layer = (sn as SnowDraw).DefaultLayer;
                }
                else
                {
                    this.Layer = "";
                }
            }
        }

        public virtual void Transform(Matrax3d m)
        {
        }

        public virtual void WriteFiele(SnowFile f)
        {
            f.WriteColor(this.mColor);
            f.WriteString(this.Layer);
        }
    }
}
