/*
 * A user control that holds a selected object, with nested node types for a property tree built by
 * reflection. NodeList.Create walks an object's public read-write properties that carry a
 * non-empty DisplayName. For each one it adds an attribute node or a child list built from an
 * enumerable value, and every child is linked back to its parent.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;

namespace Grand.控件
{
    public partial class PropertyView : UserControl
    {
        public PropertyView()
        {
            InitializeComponent();
        }

        object selectedObject;
        public object SelectedObject
        {
            get { return selectedObject; }
            // Only stores the value; setting it does not build nodes.
            set { selectedObject = value; }
        }

        class NodeBase
        {
            public object Obj;
            public string mName;
            public NodeBase mFather;
        }

        [DisplayName("止标高"), Category("设置")]
        class NodeList : NodeBase
        {
            System.Collections.Generic.List<NodeBase> Nodes = new System.Collections.Generic.List<NodeBase>();
            public NodeList()
            {
            }
            public void Add(NodeBase obj)
            {
                // Sets the parent link before storing, so every added node knows its list.
                obj.mFather = this;
                this.Nodes.Add(obj);
            }
            /// <summary>
            /// Builds a list node from the public properties of obj that are both readable and
            /// writable and carry a display name.
            /// </summary>
            public static NodeBase Create(object obj)
            {
                NodeList r = new NodeList();
                PropertyInfo[] ps = obj.GetType().GetProperties();
                for (int i = 0; i < ps.Length; i++)
                {
                    PropertyInfo p = ps[i];
                    if (p.CanRead && p.CanWrite)
                    {
                        DisplayNameAttribute p_type = (DisplayNameAttribute)Attribute.GetCustomAttribute(p, typeof(DisplayNameAttribute));
                        if (p_type != null && p_type.DisplayName != "")
                        {
                            // Type codes below Boolean are Empty, Object and DBNull, so
                            // class-typed and other non-primitive properties become attribute
                            // nodes. Primitives and strings go on to the enumerable check.
                            if (Type.GetTypeCode(p.PropertyType) < TypeCode.Boolean)
                            { AttrNode list = new AttrNode(obj, p, p_type.DisplayName); r.Add(list); }
                            else if (p.GetValue(obj, null) is System.Collections.IEnumerable enu)
                            {
                                NodeList list = new NodeList();
                                // Recurses into each element of the property's value, adding one
                                // child list per element.
                                foreach (object o in enu) list.Add(Create(o));
                                r.Add(list);
                            }
                        }
                    }
                }
                return r;
            }
        }

        class AttrNode : NodeBase
        {
            PropertyInfo Info;
            public AttrNode(object obj, PropertyInfo info, string name)
            {
                this.Obj = obj; this.Info = info; this.mName = name;
            }
        }
    }
}
