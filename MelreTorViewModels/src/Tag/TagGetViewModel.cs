/*
 * A tag as read back: integer id and name.
 */
namespace MelreTor.ViewModels.Tag
{
    public class TagGetViewModel
    {
        public int TagId { get; set; }
        public string Name { get; set; }
    }
}
