// A stand-in for the cloud poll hub's REST routes (not the real service): the "pollinghub/..." routes
// that PollHubProxyForWPF.PollingHubService calls, answered from the live sessions in SessionStore,
// and the ones the cloud API stand-in tells a starting polling's slides and its ad hoc slides to.
using System.Linq;
using System.Text.Json;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.SignalR;

namespace PollHubServer
{
    public static class PollingHubRoutes
    {
        public static void Map(WebApplication app)
        {
            var store = app.Services.GetService(typeof(SessionStore)) as SessionStore;
            var hub = app.Services.GetService(typeof(IHubContext<PollingHub>)) as IHubContext<PollingHub>;

            // The cloud API tells the hub of a polling's slides as the polling starts.
            app.MapPost("/pollinghub/SaveRunningPollingSessionDetail", (JsonElement detail) =>
            {
                var s = store.GetOrAdd(detail.GetProperty("AccessKey").GetString());
                lock (s) s.Detail = detail.Clone();
                return Results.Ok();
            });

            // The cloud API tells the hub of an ad hoc slide added to the running polling's template.
            app.MapPost("/pollinghub/AddAdhocSlide", async (JsonElement added) =>
            {
                var s = store.Find(added.GetProperty("AccessKey").GetString());
                if (s == null) return Results.NotFound();
                await PollingHub.AdhocSlideAdded(hub.Clients, s, added.GetProperty("Slide").Clone());
                return Results.Ok();
            });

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
