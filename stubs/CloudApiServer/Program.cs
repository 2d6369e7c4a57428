// Stand-in for the cloud REST API, its tus upload endpoint and the web app's template processing
// that CloudVoteAPIClient (003) calls, not the real service. It serves only the routes the client
// calls, answers in the client's envelope {status, message, data, error}, keeps in memory what it
// is sent (accounts, templates, polling data, participants, tags, uploads, settings) and answers
// from that. Sign-in and two-factor are a plain stand-in (any access key signs up on first use;
// two-factor codes are TOTP codes of the shared key it hands out). Subscriptions are billing: an
// account has none, so subscription and build-eligibility answers are unpaid, unless the server
// was started with --test-hooks and a test sets one through POST test-hooks/account.
// It listens on loopback only: --urls http://127.0.0.1:<port> (default http://127.0.0.1:5090, the address appConfig.xml gives).
// --hub http://127.0.0.1:<port> names the polling hub stand-in, which it tells of each polling's slides as it starts
// and of each ad hoc slide added to an open polling's template.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Routing;
using Microsoft.Extensions.Logging;

namespace CloudApiServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            bool testHooks = args.Contains("--test-hooks");
            args = args.Where(a => a != "--test-hooks").ToArray();

            var builder = WebApplication.CreateBuilder(args);
            builder.Logging.ClearProviders();
            string urls = builder.Configuration["urls"] ?? "http://127.0.0.1:5090";
            foreach (var url in urls.Split(';', StringSplitOptions.RemoveEmptyEntries))
            {
                var host = new Uri(url).Host;
                if (!(host == "localhost" || (IPAddress.TryParse(host.Trim('[', ']'), out var ip) && IPAddress.IsLoopback(ip))))
                {
                    Console.Error.WriteLine("Refusing to listen on " + url + ": loopback addresses only.");
                    return 2;
                }
            }
            builder.WebHost.UseUrls(urls);

            var app = builder.Build();
            var store = new Store();
            app.Use(async (context, next) =>
            {
                // One request at a time keeps the in-memory state consistent.
                await store.Gate.WaitAsync();
                try { await next(); } finally { store.Gate.Release(); }
            });
            Routes.Map(app, store, testHooks);
            app.Run();
            return 0;
        }
    }
}
