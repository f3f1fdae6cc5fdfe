/*
 * Tests FStream, a binary stream with a typed Write and Read method for each kind of value. The
 * first test writes one value of every kind, rebuilds a reader from the written data and reads
 * them back in the same order. This order matters because each read starts where the previous one
 * stopped. It then checks that nothing is left over, and that a second string form rebuilds the
 * same bytes. The other tests check that an array count larger than the remaining data is refused,
 * and that a saved file reopens with its values at their byte offsets.
 */
using System;
using System.Drawing;
using System.IO;
using System.Text;
using Grand;
using Xunit;

namespace Tests.Grand
{
    public class StreamTests
    {
        [Fact]
        public void FStreamRoundTripsEveryKind()
        {
            var f = new FStream();
            f.WriteByte(7);
            f.WriteInt16(-2);
            f.WriteUInt16(65000);
            f.WriteInt32(-100000);
            f.WriteUInt32(4000000000);
            f.WriteInt64(-1L << 40);
            f.WriteFloat(1.5f);
            f.WriteDouble(Math.PI);
            f.WriteBool(true);
            f.WriteText("钢筋 rebar", Encoding.UTF8);
            // An empty string must come back empty without shifting any value written after it.
            f.WriteText("", Encoding.UTF8);
#pragma warning disable 618
            f.WriteText("zero-terminated");
            f.WriteText2("swapped");
            f.WriteString("unicode");
#pragma warning restore 618
            f.WritePoint2d(new Point2d(1, 2));
            f.WritePoint3d(new Point3d(1, 2, 3));
            f.WriteVector2d(new Vector2d(4, 5));
            f.WriteVector3d(new Vector3d(4, 5, 6));
            f.WriteColor(Color.FromArgb(10, 20, 30, 40));
            f.WriteInt32Array(new[] { 1, 2, 3 });
            f.WritePoint2dArray(new[] { new Point2d(1, 1) });
            f.WritePoint3dArray(new[] { new Point3d(1, 1, 1) });
            // A null array has to read back as null (see the matching read), not as an empty
            // array.
            f.WriteVector2dArray(null);
            f.WriteVector3dArray(new[] { Vector3d.ZAxis });
            f.WriteByteArray(new byte[] { 9, 8 });
            f.WriteVertexFs(new[] { new VertexF(new Pointf(1, 2), 0.5f) });
            f.WriteObject(new SLength(3, 5));

            // The reader starts at position 0 of the copied data, so the reads below must follow
            // the writes one for one.
            var r = FStream.NewFile(f.DataString2());
            Assert.Equal(7, r.ReadByte());
            Assert.Equal(-2, r.ReadInt16());
            Assert.Equal(65000, r.ReadUInt16());
            Assert.Equal(-100000, r.ReadInt32());
            Assert.Equal(4000000000, r.ReadUInt32());
            Assert.Equal(-1L << 40, r.ReadInt64());
            Assert.Equal(1.5f, r.ReadFloat());
            Assert.Equal(Math.PI, r.ReadDouble());
            Assert.True(r.ReadBool());
            Assert.Equal("钢筋 rebar", r.ReadText(Encoding.UTF8));
            Assert.Equal("", r.ReadText(Encoding.UTF8));
#pragma warning disable 618
            Assert.Equal("zero-terminated", r.ReadText());
            Assert.Equal("swapped", r.ReadText2());
            Assert.Equal("unicode", r.ReadString());
#pragma warning restore 618
            Assert.True(r.ReadPoint2d() == new Point2d(1, 2));
            Assert.True(r.ReadPoint3d() == new Point3d(1, 2, 3));
            Assert.Equal(5, r.ReadVector2d().Y);
            Assert.True(r.ReadVector3d() == new Vector3d(4, 5, 6));
            Assert.Equal(Color.FromArgb(10, 20, 30, 40), r.ReadColor());
            Assert.Equal(new[] { 1, 2, 3 }, r.ReadInt32Array());
            Assert.Single(r.ReadPoint2dArray());
            Assert.Single(r.ReadPoint3dArray());
            Assert.Null(r.ReadVector2dArray());
            Assert.True(r.ReadVector3dArray()[0] == Vector3d.ZAxis);
            Assert.Equal(new byte[] { 9, 8 }, r.ReadByteArray());
            var vs = r.ReadVertexFs();
            Assert.Equal(0.5f, vs[0].Bulge);
            Assert.True(r.ReadObject<SLength>() == new SLength(3, 5));
            // After the last value ReadByte gives -1, and Position equals Length: the writes
            // produced no stray bytes.
            Assert.Equal(-1, r.ReadByte());
            Assert.Equal(r.Length, r.Position);

            // DataString and StringData are a second text form of the same data; they must rebuild
            // exactly the written bytes.
            var b = FStream.StringData(f.DataString());
            Assert.Equal(f.ToArray(), b.ToArray());
        }

        [Fact]
        public void FStreamRefusesCountsPastTheData()
        {
            var f = new FStream();
            // The count claims 1000 points, but only four more bytes follow, so reading the array
            // must throw InvalidDataException instead of returning.
            f.WriteInt32(1000);
            f.WriteInt32(1);
            // Rewind so that the read starts at the count.
            f.Position = 0;
            Assert.Throws<InvalidDataException>(() => f.ReadPoint2dArray());
        }

        [Fact]
        public void FStreamSavesAndOpensFiles()
        {
            var path = Path.GetTempFileName();
            var f = new FStream();
            for (int i = 0; i < 300; i++)
                f.WriteInt32(i);
            f.SaveFile(path);
            var r = FStream.OpenFile(path);
            // Each Int32 takes 4 bytes, so value 299 starts at 299 × 4 = 1196. Reading 299 there
            // shows the file holds the values with nothing before the first one.
            r.Position = 299 * 4;
            Assert.Equal(299, r.ReadInt32());
            File.Delete(path);
        }
    }
}
