// A stand-in for Microsoft.Xaml.Behaviors.Wpf (not served), not the real thing: an attached list of event
// triggers; each trigger listens to one event of its element by name and runs its actions (here: a command).
using System;
using System.Collections.ObjectModel;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.microsoft.com/xaml/behaviors", "Microsoft.Xaml.Behaviors")]
[assembly: XmlnsDefinition("http://schemas.microsoft.com/xaml/behaviors", "Microsoft.Xaml.Behaviors.Core")]

namespace Microsoft.Xaml.Behaviors
{
    public static class Interaction
    {
        private static readonly DependencyProperty TriggersProperty = DependencyProperty.RegisterAttached(
            "ShadowTriggers", typeof(TriggerCollection), typeof(Interaction), new PropertyMetadata(null));

        public static TriggerCollection GetTriggers(DependencyObject obj)
        {
            var triggers = (TriggerCollection)obj.GetValue(TriggersProperty);
            if (triggers == null)
            {
                triggers = new TriggerCollection(obj);
                obj.SetValue(TriggersProperty, triggers);
            }
            return triggers;
        }
    }

    public class TriggerCollection : Collection<EventTrigger>
    {
        private readonly DependencyObject _owner;

        public TriggerCollection(DependencyObject owner)
        {
            _owner = owner;
        }

        protected override void InsertItem(int index, EventTrigger item)
        {
            base.InsertItem(index, item);
            // Each trigger is attached as it is added. Removing one leaves its handler on the
            // element, whereas the library's collection detaches removed triggers.
            item.Attach(_owner);
        }
    }

    public abstract class TriggerAction : DependencyObject
    {
        public abstract void Invoke(object parameter);
    }

    [ContentProperty("Actions")]
    public class EventTrigger : DependencyObject
    {
        private readonly Collection<TriggerAction> _actions = new Collection<TriggerAction>();

        public string EventName { get; set; }

        public Collection<TriggerAction> Actions { get { return _actions; } }

        internal void Attach(DependencyObject owner)
        {
            var element = owner as FrameworkElement;
            if (element == null) return;
            if (EventName == null)
            {
                element.Initialized += (s, e) => Attach(owner);
                return;
            }
            var eventInfo = owner.GetType().GetEvent(EventName);
            if (eventInfo == null) return;
            var handler = Delegate.CreateDelegate(eventInfo.EventHandlerType, this,
                typeof(EventTrigger).GetMethod("OnEvent", BindingFlags.NonPublic | BindingFlags.Instance));
            eventInfo.AddEventHandler(owner, handler);
            foreach (var action in _actions)
            {
                var inherit = action as InvokeCommandAction;
                if (inherit != null) inherit.Owner = element;
            }
        }

        private void OnEvent(object sender, EventArgs e)
        {
            foreach (var action in _actions) action.Invoke(e);
        }
    }

    public class InvokeCommandAction : TriggerAction
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(
            "Command", typeof(ICommand), typeof(InvokeCommandAction), new PropertyMetadata(null));

        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register(
            "CommandParameter", typeof(object), typeof(InvokeCommandAction), new PropertyMetadata(null));

        internal FrameworkElement Owner;

        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        public object CommandParameter
        {
            get { return GetValue(CommandParameterProperty); }
            set { SetValue(CommandParameterProperty, value); }
        }

        public override void Invoke(object parameter)
        {
            var command = Command;
            if (command == null && Owner != null)
            {
                // The binding in the markup is to the element's DataContext; this object sits outside
                // the element tree, so the path is read there.
                var binding = System.Windows.Data.BindingOperations.GetBinding(this, CommandProperty);
                if (binding != null && binding.Path != null && Owner.DataContext != null)
                {
                    var property = Owner.DataContext.GetType().GetProperty(binding.Path.Path);
                    if (property != null) command = property.GetValue(Owner.DataContext, null) as ICommand;
                }
            }
            // When CommandParameter is null, the stub always passes the event's args to the
            // command. The library's InvokeCommandAction does so only when PassEventArgsToCommand
            // is true.
            var argument = CommandParameter ?? parameter;
            if (command != null && command.CanExecute(argument)) command.Execute(argument);
        }
    }
}
