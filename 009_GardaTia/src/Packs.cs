namespace GardaTia
{
    /// <summary>
    /// One installed pack as listed in the pack list (Name, Path, Description).
    /// </summary>
    public class Packs
    {
        public string PackName;
        public string Path;
        public string Description;
    }
}
