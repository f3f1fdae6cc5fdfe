/*
 * Keeps an entity whose type was not recognised as its full type name plus raw bytes, so it can be
 * written out again. WriteFiele writes an Int16 0, the name, an Int32 length and the bytes.
 * ReadFiele reads the same layout and gives null for length 0. Write replays the stored bytes into
 * another entity: it writes them to a new SnowFile, rewinds to 0 and lets that entity's ReadFiele
 * parse them.
 */
namespace Snow
{
    public class UnknownEntity : Entity
    {
        public string FullName;
        public byte[] ByteS;
        public UnknownEntity()
            : base()
        {
            FullName = "";
            ByteS = null;
        }
        public UnknownEntity(string fn, byte[] bs)
            : base()
        {
            FullName = fn;
            ByteS = bs;
        }
        public override void WriteFiele(SnowFile f)
        {
            // ReadFiele reads this leading Int16 back and discards it, keeping the two layouts in
            // step.
            f.WriteInt16(0);
            f.WriteString(FullName);
            // Null and empty arrays both write length 0, and both read back as null.
            if (ByteS == null || ByteS.Length == 0)
            {
                f.WriteInt32(0);
            }
            else
            {
                f.WriteInt32(ByteS.Length);
                f.Write(ByteS, 0, ByteS.Length);
            }
        }
        public override void ReadFiele(SnowFile f)
        {
            f.ReadInt16();
            FullName = f.ReadString();
            int len = f.ReadInt32();
            if (len > 0)
            {
                ByteS = new byte[len];
                f.Read(ByteS, 0, len);
            }
            else
            {
                ByteS = null;
            }
        }
        public void Write(Entity e)
        {
            using (SnowFile f = new SnowFile())
            {
                f.Write(ByteS, 0, ByteS.Length);
                // Rewinds so that e.ReadFiele starts at the first stored byte.
                f.Position = 0;
                e.ReadFiele(f);
                f.Close();
            }
        }
    }

}
