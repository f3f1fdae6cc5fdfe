using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Snow;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Tests")]

namespace Grand
{
    /// <summary>
    /// One drawing of a project: its name, entities, elevation, origin and the values plug-ins
    /// attach to it. The callers name it Grand.Drawing; it holds Snow entities, which Grand itself
    /// cannot reference, so it is compiled into BasePlate.
    /// </summary>
    public class Drawing
    {
        public string Name { get; set; }
        public double Elevation { get; set; }
        public Point2d OriginPoint { get; set; }
        [System.ComponentModel.Browsable(false)]
        public List<Entity> EntityS { get; private set; }
        readonly Dictionary<string, object> values = new Dictionary<string, object>();

        public Drawing(string name, IEnumerable<Entity> es)
        {
            Name = name;
            EntityS = es.ToList();
        }

        public void AddValue(string key, object value)
        {
            values[key] = value;
        }

        public object GetValue(string key)
        {
            object v;
            return values.TryGetValue(key, out v) ? v : null;
        }

        /// <summary>Values are kept when they are text or numbers, the kinds a file can hold.</summary>
        internal void Write(SnowFile f)
        {
            f.WriteString(Name);
            f.WriteDouble(Elevation);
            f.WritePoint2d(OriginPoint);
            var kept = values.Where(v => v.Value is string || v.Value is int || v.Value is double || v.Value is bool).ToList();
            f.WriteInt32(kept.Count);
            foreach (var v in kept)
            {
                f.WriteString(v.Key);
                f.WriteString(v.Value.GetType().FullName);
                f.WriteString(Convert.ToString(v.Value, System.Globalization.CultureInfo.InvariantCulture));
            }
            f.WriteInt32(EntityS.Count);
            foreach (var e in EntityS)
            {
                f.WriteString(e.GetType().FullName);
                e.WriteFiele(f);
            }
        }

        internal static Drawing Read(SnowFile f)
        {
            var d = new Drawing(f.ReadString(), new Entity[0]);
            d.Elevation = f.ReadDouble();
            d.OriginPoint = f.ReadPoint2d();
            for (int i = f.ReadInt32(); i > 0; i--)
            {
                string key = f.ReadString();
                Type t = Type.GetType(f.ReadString());
                d.values[key] = Convert.ChangeType(f.ReadString(), t, System.Globalization.CultureInfo.InvariantCulture);
            }
            for (int i = f.ReadInt32(); i > 0; i--)
            {
                string type = f.ReadString();
                var e = (Entity)Utility.Newobject(type);
                e.ReadFiele(f);
                d.EntityS.Add(e);
            }
            return d;
        }
    }
}

namespace BasePlate
{
    public delegate void AddDrawingEvent();

    /// <summary>
    /// The drawings of one project file. The file is a SnowFile: a header, the drawing count, then
    /// each drawing with its entities written as type name and WriteFiele, as the clipboard does.
    /// </summary>
    public class EProject
    {
        const string Header = "BasePlate.EProject";
        const int Version = 1;

        public List<Grand.Drawing> DrawingS = new List<Grand.Drawing>();
        public event AddDrawingEvent AddDrawingEvent;

        static EProject()
        {
            // Entities of this program are built by name (clipboard, project file) through Snow.
            Utility.AssemblyS.Add(typeof(EProject).Assembly);
        }

        /// <summary>Adds a drawing of copies of the entities; a blank name numbers it.</summary>
        public void AddDrawing(string name, IEnumerable<Entity> es)
        {
            if (string.IsNullOrWhiteSpace(name))
                name = "图纸" + (DrawingS.Count + 1);
            DrawingS.Add(new Grand.Drawing(name, es.Select(e => e.Copy())));
            AddDrawingEvent?.Invoke();
        }

        public void SaveFile(string path)
        {
            var f = new SnowFile();
            f.WriteString(Header);
            f.WriteInt32(Version);
            f.WriteInt32(DrawingS.Count);
            foreach (var d in DrawingS)
                d.Write(f);
            f.SaveFile(path);
        }

        /// <summary>Throws when the file is not a project file; the project is then unchanged.</summary>
        public void OpenFile(string path)
        {
            var f = SnowFile.OpenFile(path);
            var list = new List<Grand.Drawing>();
            try
            {
                if (f.ReadString() != Header || f.ReadInt32() > Version)
                    throw new InvalidDataException();
                for (int n = f.ReadInt32(); n > 0; n--)
                    list.Add(Grand.Drawing.Read(f));
            }
            catch (Exception)
            {
                throw new InvalidDataException("不是工程文件：" + path);
            }
            DrawingS = list;
            AddDrawingEvent?.Invoke();
        }
    }
}
