namespace GardaTia
{
    /// <summary>
    /// One Activity element of a pack's activity file (Name, Path, Image, Swf, Description, Keywords).
    /// </summary>
    public class Activities
    {
        public string ActivityName;
        public string Path;
        public string Image;
        public string SwfName;
        public string Description;
        public string Keywords;
    }
}
