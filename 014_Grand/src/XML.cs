/*
 * Reads XML into objects. XmlReadNode wraps an XmlNode for attribute and child access and typed
 * conversion. ToObject maps an element name to a type through Type.GetType plus registered
 * resolvers, creates it and lets it read itself. Files and strings are parsed with XmlResolver set
 * to null, and Copy clones an object by writing it to XML and reading it back. The static XML
 * class offers matching helpers for single attributes, escaping and RGB colour text.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

using System.Drawing;

using System.IO;

using System.Security;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace Grand

{
    public class XmlReadNode
    {
        public delegate Type TypeResolver(string name);

        XmlNode mNode;

        #region Property
        public string Name
        {
            get { return mNode.Name; }
        }
        public int Count
        {
            get { return mNode.ChildNodes.Count; }
        }
        /// <summary>
        /// Each access wraps the child in a new XmlReadNode.
        /// </summary>
        public XmlReadNode this[int i]
        {
            get
            {
                return new XmlReadNode(mNode.ChildNodes[i]);
            }
        }
        static List<TypeResolver> mTypeResolvers= new List<TypeResolver>();
        public static void AddTypeResolver(TypeResolver fun)
        {
            mTypeResolvers.Add(fun);
        }
        /// <summary>
        /// A missing attribute reads as "", the same as an empty one.
        /// </summary>
        public string this[string key]
        {
            get
            {
                var a = mNode.Attributes[key];
                if (a == null) return "";
                return a.Value;
            }
        }

        #endregion

        XmlReadNode(XmlNode n) { mNode = n; }

        /// <summary>
        /// A missing or empty attribute returns def. For bool, "1" and "0" are rewritten first;
        /// other text goes to the type's TypeDescriptor converter, which throws when it cannot
        /// convert.
        /// </summary>
        public T Read<T>(string key, T def = default(T))
        {
            var tem = mNode.Attributes[key];
            if (tem == null || tem.Value == "") return def;
            string v = tem.Value;
            if (typeof(T) == typeof(bool))
            {
                var bt = tem.Value == "1";
                if (bt || tem.Value == "0")
                {
                    //必须是True/False
                    v = bt.ToString();
                }
            }

            return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFrom(v);
        }

        /// <summary>
        /// Splits the attribute with Text.Split using separator and step, converts each piece to T
        /// and appends it to vs without clearing it. A missing or empty attribute, or a null split,
        /// leaves vs untouched.
        /// </summary>
        public void Reads<T>(string key, char separator, int step, List<T> vs)
        {
            var tem = mNode.Attributes[key];
            if (tem == null || tem.Value == "") return;
            var rs = Text.Split(tem.Value, separator, step);
            if (rs == null) return;
            for (int i = 0; i < rs.Length; i++)
            {
                var v = (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFrom(rs[i]);
                vs.Add(v);
            }
        }

        /// <summary>
        /// Resolver handed to Type.GetType; the assembly argument is ignored. It tries Type.GetType
        /// on the name, then each registered resolver in order, and the first non-null type wins.
        /// </summary>
        static Type _TypeResolver(System.Reflection.Assembly assembly, string name, bool b)
        {

            //查找自身
            var t = Type.GetType(name);
            if (t != null) return t;

            foreach (var fun in mTypeResolvers)
            {
                t = fun(name);
                if (t != null) return t;
            }

            return null;
        }

        /// <summary>
        /// The element name is the type name. A type that cannot be found or does not implement
        /// IXmlFileObject gives null, and Activator.CreateInstance needs a public parameterless
        /// constructor.
        /// </summary>
        public IXmlFileObject ToObject()
        {
            var type = Type.GetType(this.Name, null, _TypeResolver);

            if (type != null && typeof(IXmlFileObject).IsAssignableFrom(type))
            {
                var obj = Activator.CreateInstance(type);
                if (obj is IXmlFileObject)
                {
                    var rt = obj as IXmlFileObject;
                    rt.Read(this);
                    return rt;

                }
            }
            return null;
        }

        /// <summary>
        /// 姓名分配
        /// </summary>
        /// <param name="node"></param>
        public void DistributeName(XmlReadNode node)
        {
            // Looks up an attribute of node named after this element. When it has text,
            // Overt.GetValue and SetValue apply it under "name". Every child is then handled the
            // same way, depth first.
            var nn = node[this.Name];
            if (nn != "")
            {
                var tt = Overt.GetValue(mNode, "name");
                Overt.SetValue(tt, "name", nn);
            }
            for (int i = 0; i < this.Count; i++)
            {
                this[i].DistributeName(node);
            }
        }

        /// <summary>
        /// Returns null for a missing file. The text is decoded as GB2312, and LoadXml throws on
        /// malformed XML.
        /// </summary>
        public static XmlReadNode OpenFile(string path)
        {
            if (!File.Exists(path)) return null;
            using (var sr = new StreamReader(path, Encoding.GetEncoding("GB2312")))
            {
                var doc = sr.ReadToEnd();
                var xd = new XmlDocument();
                xd.XmlResolver = null;
                xd.LoadXml(doc);
                if (!xd.HasChildNodes) return null;
                // Wraps the root element, skipping any declaration, comment or processing
                // instruction that comes before it.
                return new XmlReadNode(xd.DocumentElement);
            }

        }

        public static XmlReadNode LoadForString(string txt)
        {

            // Null, empty or whitespace text gives null; any other text must be well-formed XML.
            if (string.IsNullOrWhiteSpace(txt)) return null;

            var xd = new XmlDocument();
            xd.XmlResolver = null;
            xd.LoadXml(txt);
            if (!xd.HasChildNodes) return null;
            var rt = new XmlReadNode(xd.DocumentElement);

            return rt;
        }

        /// <summary>
        /// 复制对象
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public static IXmlFileObject Copy(IXmlFileObject obj)
        {
            // Round trip: the result of Write is turned to text, parsed and rebuilt through
            // ToObject, so the copy holds only what Write and Read carry.
            var xml = obj.Write();

            if (xml == null) return null;

            var mn = XmlReadNode.LoadForString(xml.ToString());
            if (mn == null) return null;
            return mn.ToObject();
        }
    }

    public static class XML
    {
        public static T AttrVal<T>(XmlNode Node, string N)
        {
            // A null node, a missing attribute or a blank value all give default(T). Other text is
            // converted as in XmlReadNode.Read, but without the bool rewriting.
            if (Node == null) return default(T);
            var a = Node.Attributes[N];
            if (a == null) return default(T);
            string v = a.Value;
            if (v.Trim() == "") return default(T);
            return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFrom(v);
        }

        public static string Xtxt(string C)
        {
            if (C == null || C == "") return "";
            // Null and "" give "". Other text has the XML special characters replaced by entities.
            return SecurityElement.Escape(C);
        }

        public static string ColorToString(Color C)
        {
            // Alpha is dropped; R 255, G 128, B 0 becomes "255,128,0".
            return C.R.ToString() + "," + C.G.ToString() + "," + C.B.ToString();
        }

        public static Color StringToColor(string v)
        {
            // Parts after the third are ignored, and fewer than three give White. Color.FromArgb
            // throws when a part is outside 0 to 255.
            var ss = v.Split(',');
            if (ss.Length < 3) return Color.White;
            int r = (int)Text.Val(ss[0]);
            int g = (int)Text.Val(ss[1]);
            int b = (int)Text.Val(ss[2]);
            return Color.FromArgb(r, g, b);
        }
    }
}
