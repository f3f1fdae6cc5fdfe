namespace FilesList
{
    /// <summary>The document the tree keeps a field of; nothing in it is used.</summary>
    internal class Document
    {
    }
}
