namespace CloudVoteAPIViewModels.ViewModels.Template
{
    /// <summary>
    /// A new tag of a subscription.
    /// </summary>
    public class TagAddViewModel
    {
        public int SubscriptionId { get; set; }
        public string Name { get; set; }
    }

    /// <summary>
    /// Puts an existing tag on a template.
    /// </summary>
    public class AddTemplateTagViewModel
    {
        public int TagId { get; set; }
        public int TemplateId { get; set; }
    }
}
