namespace DataTables
{
    /// <summary>A piece of the cutting list: its length and how many are still to cut.</summary>
    public class model
    {
        public int Name;
        public int Num;
    }
}
