namespace GardaTia
{
    /// <summary>
    /// One Category element of a pack's activity file (name, description, image, icon).
    /// </summary>
    public class Category
    {
        public string CategoryName;
        public string Description;
        public string Image;
        public string Icon;
    }
}
