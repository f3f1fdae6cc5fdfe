/*
 * Beam turns its fields into an XmlWriteNode named by its full type name and fills them back from
 * an XmlReadNode. The first test writes a Beam and a list attribute under a root, reloads the tree
 * from its string and rebuilds the Beam through a registered name-to-type resolver. The second
 * test stores typed values in a PropertyValue file with a version number, then reads them back
 * through a new instance.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Grand;
using Xunit;

namespace Tests.Grand
{
    public class Beam : IXmlFileObject
    {
        public string Name;
        public int Width;
        public bool Top;
        public JB_ZJ Bar;

        public XmlWriteNode Write()
        {
            // The node name is the full type name so that ToObject can find the type through the
            // resolver the test registers.
            var n = new XmlWriteNode(typeof(Beam).FullName);
            n.Adds("name", Name, "w", Width, "top", Top, "bar", Bar);
            return n;
        }

        public void Read(XmlReadNode f)
        {
            Name = f.Read<string>("name");
            // -1 is used when "w" yields nothing. A width of 0 written by the test comes back as
            // -1, so a zero width ends up as this default.
            Width = f.Read("w", -1);
            Top = f.Read<bool>("top");
            Bar = f.Read<JB_ZJ>("bar");
        }
    }

    public class XmlTests
    {
        [Fact]
        public void WritesAndReadsObjects()
        {
            var root = new XmlWriteNode("root");
            // The name holds a quote, an ampersand and angle brackets, which must survive XML
            // escaping.
            root.Add(new Beam { Name = "KL1 'a' & <b>", Width = 0, Top = true, Bar = "B25" }.Write());
            root.Add("pts", "1,2,3,4");

            var rd = XmlReadNode.LoadForString(root.ToString());
            var pts = new List<int>();
            // Splits the "pts" value at commas and adds each part to the list as an int.
            rd.Reads("pts", ',', 1, pts);
            Assert.Equal(new[] { 1, 2, 3, 4 }, pts);
            // The resolver must be registered before ToObject, which uses it to turn the node name
            // into a type.
            XmlReadNode.AddTypeResolver(n => typeof(Beam).Assembly.GetType(n));
            var beam = (Beam)rd[0].ToObject();
            Assert.Equal("KL1 'a' & <b>", beam.Name);
            Assert.Equal(-1, beam.Width);
            Assert.True(beam.Top);
            Assert.Equal("B25", beam.Bar.ToString());

            var copy = (Beam)XmlReadNode.Copy(beam);
            Assert.Equal(beam.Name, copy.Name);
        }

        [Fact]
        public void PropertyValueSavesAndReloads()
        {
            var path = Path.GetTempFileName();
            // Delete the temp file so that PropertyValue starts without an existing file.
            File.Delete(path);
            var p = new PropertyValue(path);
            p.SetValue("层高", 3000);
            p.SetValue("name", "B 区");
            // Backslashes and quotes in a path must survive the save and reload.
            p.SetValue("folder", "D:\\料表\\\"新\"\\");
            p.SetValue("ratio", 0.25);
            p.SetValue("on", true);
            p.SetValue("list", new List<int> { 1, 2 });
            p.SetValue("flags", new List<bool> { true, false });
            // 3 is stored as the version that the new instance reports.
            p.Save(3);

            var q = new PropertyValue(path);
            Assert.Equal(3, q.Version);
            Assert.Equal(3000, q.GetValue<int>("层高"));
            Assert.Equal("B 区", q.GetValue<string>("name"));
            Assert.Equal("D:\\料表\\\"新\"\\", q.GetValue<string>("folder"));
            Assert.Equal(0.25, q.GetValue<double>("ratio"));
            Assert.True(q.GetValue<bool>("on"));
            // A saved List<int> can be read back as int[].
            Assert.Equal(new[] { 1, 2 }, q.GetValue<int[]>("list"));
            Assert.Equal(new[] { true, false }, q.GetValue<bool[]>("flags"));
            // A missing key returns the given default.
            Assert.Equal(7, q.GetValue("missing", 7));
            File.Delete(path);
        }
    }
}
