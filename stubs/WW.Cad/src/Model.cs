// Stand-in for the DWG/DXF library's drawing model (see stubs/WW.Cad/src/IO.cs): header version,
// text styles, dimension styles, layers and entities, as Snow's DWG code calls them.
using System;
using System.Collections.Generic;
using WW.Cad.Model.Entities;
using WW.Cad.Model.Tables;

namespace WW.Cad.Model
{
    /// <summary>File versions, oldest first, so they compare with &lt; and &lt;=; the value's
    /// $ACADVER code is in DxfModel.VersionCodes.</summary>
    public enum DxfVersion
    {
        Dxf12, Dxf13, Dxf14, Dxf15, Dxf18, Dxf21, Dxf24, Dxf27, Dxf32,
        AutoCad2018 = Dxf32,
    }

    public enum ColorType { ByLayer, ByBlock, ByColor, ByColorIndex }

    public class DxfHeader
    {
        public DxfVersion AcadVersion;
    }

    /// <summary>Table records kept in order and found by name, ignoring case as DXF does.</summary>
    public class DxfTable<T> : IEnumerable<T> where T : class
    {
        private readonly List<T> items = new List<T>();
        private readonly Func<T, string> name;

        internal DxfTable(Func<T, string> name) { this.name = name; }

        public int Count => items.Count;
        public void Add(T item) => items.Add(item);
        public bool Contains(string n) => Find(n) != null;
        public T this[string n] => Find(n);

        private T Find(string n) => items.Find(t => string.Equals(name(t), n, StringComparison.OrdinalIgnoreCase));
        public IEnumerator<T> GetEnumerator() => items.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public class DxfModel
    {
        internal static readonly string[] VersionCodes =
            { "AC1009", "AC1012", "AC1014", "AC1015", "AC1018", "AC1021", "AC1024", "AC1027", "AC1032" };

        public DxfHeader Header { get; } = new DxfHeader();
        public DxfTable<DxfTextStyle> TextStyles { get; } = new DxfTable<DxfTextStyle>(s => s.Name);
        public DxfTable<DxfDimensionStyle> DimensionStyles { get; } = new DxfTable<DxfDimensionStyle>(s => s.Name);
        public DxfTable<DxfLayer> Layers { get; } = new DxfTable<DxfLayer>(l => l.Name);
        public List<DxfEntity> Entities { get; } = new List<DxfEntity>();

        public DxfModel() : this(DxfVersion.AutoCad2018) { }

        public DxfModel(DxfVersion version)
        {
            Header.AcadVersion = version;
        }
    }
}
