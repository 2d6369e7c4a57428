// A stand-in for the cloud's live polling hub and notification hub (not the real service). It
// listens on 127.0.0.1 only: `dotnet PollHubServer.dll --port 5080`.
using System;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.Extensions.DependencyInjection;
using PollHubServer;

int port = 5080;
int i = Array.IndexOf(args, "--port");
if (i >= 0 && i + 1 < args.Length) port = int.Parse(args[i + 1]);

var builder = WebApplication.CreateBuilder(new WebApplicationOptions { Args = Array.Empty<string>() });
builder.WebHost.UseUrls($"http://127.0.0.1:{port}");
builder.Services.AddSignalR().AddJsonProtocol(o => o.PayloadSerializerOptions.IncludeFields = true);
builder.Services.AddSingleton<SessionStore>();
builder.Services.AddSingleton<NotificationStore>();
var app = builder.Build();
app.MapHub<PollingHub>("/pollingHub");
app.MapHub<NotificationHub>("/notificationHub");
PollingHubRoutes.Map(app);
NotificationHub.MapRoutes(app);
app.Run();
