/*
 * Places a list of child subscription ids under one parent subscription id.
 */
using System.Collections.Generic;

namespace MelreTor.ViewModels.Subscription
{
    public class AssociateChildSubscriptionWithParentViewModel
    {
        public int ParentSubscriptionId { get; set; }
        public List<int> ChildSubscriptionIds { get; set; }
    }
}
