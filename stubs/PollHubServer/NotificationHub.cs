// A stand-in for the cloud's notification hub (not the real service). A desktop program hands
// shakes with its access key and receives the notifications sent to that key that no action has
// closed; it reports dismissals and actions back. Notifications are posted to
// POST /notifications/{accessKey} (as the cloud's portal would send them).
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.SignalR;

namespace PollHubServer
{
    public class Notification
    {
        public int SentNotificationId { get; set; }
        public int NotificationSubscriptionAssociationId { get; set; }
        public string Title { get; set; }
        public string Message { get; set; }
        public int ActionTypeId { get; set; }
        public bool HasActionTaken { get; set; }
        public int DismissCount { get; set; }
        public bool IsCritical { get; set; }
        public int NotificationObserverTypeId { get; set; }
        public int NotificationId { get; set; }
        public List<NotificationMetaData> MetaData { get; set; }
    }

    public class NotificationMetaData
    {
        public string MetaDataKey { get; set; }
        public string MetaDataValue { get; set; }
    }

    public class NotificationUpdate
    {
        public int SentNotificationId { get; set; }
        public int NotificationSubscriptionAssociationId { get; set; }
        public int DismissCount { get; set; }
        public bool HasActionTaken { get; set; }
        public string DeviceUUId { get; set; }
    }

    public class NotificationStore
    {
        private int _lastId;
        public readonly ConcurrentDictionary<string, List<Notification>> ByAccessKey = new ConcurrentDictionary<string, List<Notification>>();

        public Notification Add(string accessKey, Notification n)
        {
            n.SentNotificationId = Interlocked.Increment(ref _lastId);
            if (n.NotificationId == 0) n.NotificationId = n.SentNotificationId;
            var list = ByAccessKey.GetOrAdd(accessKey, _ => new List<Notification>());
            lock (list) list.Add(n);
            return n;
        }

        public List<Notification> Open(string accessKey)
        {
            var list = ByAccessKey.GetOrAdd(accessKey, _ => new List<Notification>());
            lock (list) return list.Where(n => !n.HasActionTaken).ToList();
        }
    }

    public class NotificationHub : Hub
    {
        private readonly NotificationStore _store;

        public NotificationHub(NotificationStore store) { _store = store; }

        public async Task Handshake(string systemId, string accessKey, string clientType)
        {
            await Groups.AddToGroupAsync(Context.ConnectionId, "key:" + accessKey);
            Context.Items["accessKey"] = accessKey;
            await Clients.Caller.SendAsync("NotificationsReceived", _store.Open(accessKey));
        }

        public Task TakeActionAgainstNotification(NotificationUpdate update)
        {
            foreach (var list in _store.ByAccessKey.Values)
                lock (list)
                    foreach (var n in list.Where(n => n.SentNotificationId == update.SentNotificationId))
                    {
                        n.DismissCount = update.DismissCount;
                        n.HasActionTaken = update.HasActionTaken;
                    }
            return Task.CompletedTask;
        }

        public static void MapRoutes(WebApplication app)
        {
            var store = app.Services.GetService(typeof(NotificationStore)) as NotificationStore;
            var hub = app.Services.GetService(typeof(IHubContext<NotificationHub>)) as IHubContext<NotificationHub>;
            app.MapPost("/notifications/{accessKey}", async (string accessKey, Notification n) =>
            {
                store.Add(accessKey, n);
                await hub.Clients.Group("key:" + accessKey).SendAsync("NotificationsReceived", new List<Notification> { n });
                return Results.Json(n);
            });
        }
    }
}
