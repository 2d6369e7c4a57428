// A stand-in for the cloud poll hub's REST routes (not the real service): the "pollinghub/..." routes
// that PollHubProxyForWPF.PollingHubService calls, answered from the live sessions in SessionStore.
using System.Linq;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;

namespace PollHubServer
{
    public static class PollingHubRoutes
    {
        public static void Map(WebApplication app)
        {
            var store = app.Services.GetService(typeof(SessionStore)) as SessionStore;

            app.MapGet("/pollinghub/IsPollingSessionRunning", (string accessKey) =>
            {
                var s = store.Find(accessKey);
                return s != null && s.Active && s.Running;
            });

            app.MapGet("/pollinghub/GetCurrentSlideResponses", (string accessKey) =>
            {
                var s = store.Find(accessKey);
                if (s == null) return Results.NotFound();
                lock (s) return Results.Json(s.Responses.ToDictionary(kv => kv.Key, kv => kv.Value.Select(r => r.AnswerOrdinal).ToList()));
            });

            app.MapGet("/pollinghub/GetCurrentSlideResponsesWithTimestamp", (string accessKey) =>
            {
                var s = store.Find(accessKey);
                if (s == null) return Results.NotFound();
                lock (s) return Results.Json(s.Responses.ToDictionary(kv => kv.Key, kv => kv.Value.ToList()));
            });

            app.MapGet("/pollinghub/GetJoinedParticipantInfo", (int pollingParticipantId, string accessKey) =>
            {
                var s = store.Find(accessKey);
                if (s == null) return Results.NotFound();
                lock (s)
                {
                    if (!s.Participants.TryGetValue(pollingParticipantId, out var p)) return Results.NotFound();
                    return Results.Json(new { status = "Success", message = p.Data.ToList() });
                }
            });
        }
    }
}
