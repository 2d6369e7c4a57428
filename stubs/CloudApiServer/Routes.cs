// Stand-in routes of the cloud REST API (see Program.cs), not the real service.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;

namespace CloudApiServer
{
    public static class Routes
    {
        private const string TwoFactorCookie = "Identity.TwoFactorUserId";
        private static readonly HttpClient HubClient = new HttpClient();

        private static IResult Envelope(string status, string message, JsonNode data, string error, int code)
        {
            var o = new JsonObject { ["status"] = status, ["message"] = message, ["data"] = data, ["error"] = error };
            return Results.Content(o.ToJsonString(), "application/json", null, code);
        }

        // The client reads every envelope value as text, so none of them is ever null.
        private static IResult Ok(JsonNode data, string message = "Success") => Envelope("Success", message, data, "", 200);
        private static IResult Fail(string message, int code = 400) => Envelope("Failure", message, "", message, code);
        private static IResult Unauthorized() => Fail("Unauthorized", 401);

        private static async Task<JsonNode> Body(HttpRequest request)
        {
            using var reader = new StreamReader(request.Body);
            return J.Parse(await reader.ReadToEndAsync());
        }

        private static string Route(HttpContext c, string name) => c.Request.RouteValues[name]?.ToString();
        private static int RouteInt(HttpContext c, string name) => int.TryParse(Route(c, name), out var i) ? i : 0;

        public static void Map(WebApplication app, Store s, bool testHooks)
        {
            Account Caller(HttpContext c)
            {
                string auth = c.Request.Headers["Authorization"].ToString();
                if (!auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase)) return null;
                return s.Tokens.TryGetValue(auth.Substring(7).Trim(), out var a) ? a : null;
            }

            PendingLogin Pending(HttpContext c) =>
                c.Request.Cookies.TryGetValue(TwoFactorCookie, out var id) && s.PendingLogins.TryGetValue(id, out var p) ? p : null;

            // The live polling hub stand-in (the --hub start option), told of pollings and ad hoc slides.
            string hub = app.Configuration["hub"];

            // ---------------------------------------------------------------- sign-in, two-factor
            app.MapPost("api/authentication/authenticate", async (HttpContext c) =>
            {
                var b = await Body(c.Request);
                string key = J.Str(b?["AccessKey"]), password = J.Str(b?["Password"]);
                if (string.IsNullOrEmpty(key) || string.IsNullOrEmpty(password)) return Fail("Invalid credentials.");
                if (!s.Accounts.TryGetValue(key, out var account))
                {
                    account = new Account { UserId = Guid.NewGuid().ToString(), AccessKey = key, Password = password };
                    s.Accounts[key] = account;
                }
                else if (account.Password != password) return Fail("Invalid credentials.");
                string pendingId = Guid.NewGuid().ToString("N");
                s.PendingLogins[pendingId] = new PendingLogin { Account = account, Verified = !account.TwoFactorEnabled };
                c.Response.Cookies.Append(TwoFactorCookie, pendingId, new CookieOptions { Path = "/", HttpOnly = true });
                return Ok(new JsonObject { ["twoFactorEnabled"] = account.TwoFactorEnabled, ["twoFactorSetup"] = account.AuthenticatorSet });
            });

            app.MapGet("api/authentication/token", (HttpContext c) =>
            {
                var p = Pending(c);
                if (p == null) return Unauthorized();
                if (!p.Verified) return Fail("Two-factor verification is required.", 401);
                c.Request.Cookies.TryGetValue(TwoFactorCookie, out var id);
                s.PendingLogins.Remove(id);
                string token = Guid.NewGuid().ToString("N");
                s.Tokens[token] = p.Account;
                return Ok(new JsonObject { ["token"] = token, ["userId"] = p.Account.UserId });
            });

            app.MapGet("api/authentication/qrcode/key", (HttpContext c) =>
            {
                var p = Pending(c);
                if (p == null) return Unauthorized();
                if (p.Account.AuthenticatorSet) return Fail("An authenticator is already set up.");
                p.Account.SharedKey ??= Totp.NewKey();
                string uri = "otpauth://totp/CloudApiServer:" + Uri.EscapeDataString(p.Account.AccessKey) + "?secret=" + p.Account.SharedKey + "&issuer=CloudApiServer&digits=6";
                return Ok(new JsonObject { ["sharedKey"] = p.Account.SharedKey, ["authenticatorUri"] = uri });
            });

            app.MapPost("api/authentication/verify/authenticator/app/code", async (HttpContext c) =>
            {
                var p = Pending(c);
                if (p == null) return Unauthorized();
                var b = await Body(c.Request);
                if (p.Account.AuthenticatorSet || !Totp.Verify(p.Account.SharedKey, J.Str(b?["Code"]))) return Fail("Verification code is invalid.");
                p.Account.AuthenticatorSet = true;
                p.Account.TwoFactorEnabled = true;
                p.Account.RecoveryCodes = Enumerable.Range(0, 10).Select(_ => Guid.NewGuid().ToString("N").Substring(0, 10)).ToList();
                p.Verified = true;
                return Ok(new JsonObject { ["recoveryCodes"] = J.Array(p.Account.RecoveryCodes.Select(x => (JsonNode)x)) });
            });

            app.MapPost("api/authentication/verify/twofa/code", async (HttpContext c) =>
            {
                var p = Pending(c);
                if (p == null) return Unauthorized();
                var b = await Body(c.Request);
                if (!p.Account.AuthenticatorSet || !Totp.Verify(p.Account.SharedKey, J.Str(b?["Code"]))) return Fail("Verification code is invalid.");
                p.Verified = true;
                return Ok(true);
            });

            app.MapPost("api/authentication/verify/twofa/recovery/code", async (HttpContext c) =>
            {
                var p = Pending(c);
                if (p == null) return Unauthorized();
                var b = await Body(c.Request);
                if (!p.Account.RecoveryCodes.Remove(J.Str(b?["Code"]) ?? "")) return Fail("Recovery code is invalid.");
                p.Verified = true;
                return Ok(true);
            });

            if (testHooks)
            {
                // Test-only: creates or changes an account, its two-factor duty and its subscription.
                app.MapPost("test-hooks/account", async (HttpContext c) =>
                {
                    var b = await Body(c.Request) as JsonObject;
                    string key = J.Str(b?["AccessKey"]);
                    if (string.IsNullOrEmpty(key)) return Fail("AccessKey is required.");
                    if (!s.Accounts.TryGetValue(key, out var account))
                    {
                        account = new Account { UserId = Guid.NewGuid().ToString(), AccessKey = key, Password = J.Str(b["Password"]) };
                        s.Accounts[key] = account;
                    }
                    if (b["TwoFactorEnabled"] != null) account.TwoFactorEnabled = J.Bool(b["TwoFactorEnabled"]);
                    if (b["Subscription"] is JsonObject sub)
                    {
                        sub = (JsonObject)J.Clone(sub);
                        if (J.Int(sub["SubscriptionId"]) == 0) sub["SubscriptionId"] = s.NewId();
                        sub["UserId"] = account.UserId;
                        account.Subscription = sub;
                    }
                    if (b["AppSettings"] is JsonArray appSettings) account.AppSettings = (JsonArray)J.Clone(appSettings);
                    if (b["PlanAppSettings"] is JsonArray planSettings) account.PlanAppSettings = (JsonArray)J.Clone(planSettings);
                    return Ok(new JsonObject { ["UserId"] = account.UserId, ["SubscriptionId"] = account.SubscriptionId });
                });
            }

            // ---------------------------------------------------------------- subscription (billing)
            app.MapGet("api/subscription/details/by/user/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (Route(c, "id") != a.UserId) return Fail("Not allowed.", 403);
                if (a.Subscription == null) return Fail("No subscription found.", 404);
                return Ok(J.Clone(a.Subscription));
            });

            app.MapGet("api/subscription/{userId}/app-settings", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (Route(c, "userId") != a.UserId || a.Subscription == null) return Fail("No subscription found.", 404);
                var list = J.Array(a.AppSettings.Select(x => { var o = (JsonObject)J.Clone(x); o["UserId"] = a.UserId; return (JsonNode)o; }));
                return Ok(list);
            });

            app.MapGet("api/subscription/subscription-plans/{id}/app-settings", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (a.Subscription == null || J.Int(a.Subscription["SubscriptionPlanId"]) != RouteInt(c, "id")) return Fail("No subscription plan found.", 404);
                return Ok(J.Clone(a.PlanAppSettings));
            });

            app.MapGet("api/subscription/settings/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                int id = RouteInt(c, "id");
                if (a.Subscription == null || a.SubscriptionId != id) return Fail("No subscription found.", 404);
                s.SubscriptionSettings.TryGetValue(id, out var settings);
                var list = J.Array((settings ?? J.Obj()).Select(kv => (JsonNode)new JsonObject { ["Key"] = kv.Key, ["Value"] = J.Clone(kv.Value) }));
                return Ok(new JsonObject { ["SubscriptionId"] = id, ["Settings"] = list });
            });

            app.MapPut("api/subscription/setting/update", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                int id = J.Int(b?["SubscriptionId"]);
                string name = J.Str(b?["SettingName"]);
                if (a.Subscription == null || a.SubscriptionId != id) return Fail("No subscription found.", 404);
                if (string.IsNullOrEmpty(name)) return Fail("SettingName is required.");
                if (!s.SubscriptionSettings.TryGetValue(id, out var settings)) s.SubscriptionSettings[id] = settings = new JsonObject();
                settings[name] = J.Str(b["SettingValue"]);
                return Ok(true);
            });

            app.MapGet("api/subscription/template/settings/{userId}", (HttpContext c) =>
                Caller(c) == null ? Unauthorized() : Ok(Store.DefaultTemplateSettings()));

            app.MapGet("api/ezvoteconnect/build/latest", (HttpContext c) =>
                Caller(c) == null ? Unauthorized() : Fail("No build is published.", 404));

            app.MapGet("api/ezvoteconnect/build/by/buildnumber/{number}", (HttpContext c) =>
                Caller(c) == null ? Unauthorized() : Fail("No build is published.", 404));

            app.MapPost("api/ezvoteconnect/build/before/expiry", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (a.Subscription == null) return Fail("No subscription found.", 404);
                return Fail("No build is published.", 404);
            });

            app.MapGet("api/values/latest", () => Ok(new JsonObject { ["isUpdated"] = true }));

            // ---------------------------------------------------------------- templates
            IEnumerable<JsonObject> Owned(Account a) => s.Templates.Where(t => J.Str(t["UserId"]) == a.UserId);
            JsonObject Template(Account a, int id) => s.Templates.FirstOrDefault(t => J.Int(t["TemplateId"]) == id &&
                (J.Str(t["UserId"]) == a.UserId || (a.SubscriptionId > 0 && J.Int(t["SubscriptionId"]) == a.SubscriptionId)));
            JsonNode Infos(IEnumerable<JsonObject> ts) => J.Array(ts.Select(t => (JsonNode)J.Pick(t, "TemplateId", "TemplateName", "LastModifiedDate")));
            bool Archived(JsonObject o) => J.Bool(o["IsArchived"]);

            JsonObject NewTemplate(Account a, JsonObject t)
            {
                int id = s.NewId();
                t["TemplateId"] = id;
                t["UserId"] = a.UserId;
                t["SubscriptionId"] = a.SubscriptionId;
                t["IsArchived"] = false;
                if (t["CreatedDate"] == null || J.Date(t["CreatedDate"]).Year < 2) t["CreatedDate"] = J.Now();
                if (t["LastModifiedDate"] == null || J.Date(t["LastModifiedDate"]).Year < 2) t["LastModifiedDate"] = J.Now();
                var slides = J.Arr(t["Slides"]);
                t["Slides"] = slides;
                foreach (var slide in slides.OfType<JsonObject>()) { slide["SlideId"] = s.NewId(); slide["TemplateId"] = id; slide["IsVisible"] ??= true; }
                var meta = J.Arr(t["TemplateMetaData"]);
                t["TemplateMetaData"] = meta;
                foreach (var m in meta.OfType<JsonObject>()) m["TemplateMetaDataId"] = s.NewId();
                var settings = t["TemplateSettings"] as JsonObject ?? Store.DefaultTemplateSettings();
                settings["TemplateSettingId"] = s.NewId();
                settings["TemplateId"] = id;
                t["TemplateSettings"] = settings;
                t["TemplateTags"] = new JsonArray();
                s.Templates.Add(t);
                return t;
            }

            app.MapPost("api/template/upload", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var form = await c.Request.ReadFormAsync();
                if (J.Parse(form["tvm"]) is not JsonObject tvm) return Fail("The template (tvm) is missing.");
                if (J.Str(tvm["UserId"]) != a.UserId) return Fail("Not allowed.", 403);
                if (tvm["Slides"] is not JsonArray) return Fail("Slides are required.");
                return Ok(J.Int(NewTemplate(a, tvm)["TemplateId"]));
            });

            app.MapGet("api/template/list", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                return Ok(J.Array(Owned(a).Where(t => !Archived(t)).Select(t =>
                {
                    var o = J.Pick(t, "TemplateId", "TemplateName", "LastModifiedDate", "UserId", "TemplateMetaData", "AudienceView");
                    o["SlideImageURL"] = J.Clone(J.Arr(t["Slides"]).OfType<JsonObject>().FirstOrDefault()?["URL"]);
                    return (JsonNode)o;
                })));
            });

            app.MapGet("api/template/list/info", (HttpContext c) =>
            {
                var a = Caller(c);
                return a == null ? Unauthorized() : Ok(Infos(Owned(a).Where(t => !Archived(t))));
            });

            app.MapGet("api/template/archived/list/info", (HttpContext c) =>
            {
                var a = Caller(c);
                return a == null ? Unauthorized() : Ok(Infos(Owned(a).Where(Archived)));
            });

            IResult Shared(HttpContext c, bool archived)
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                int sub = RouteInt(c, "sub");
                if (sub == 0 || sub != a.SubscriptionId) return Fail("No subscription found.", 404);
                return Ok(Infos(s.Templates.Where(t => J.Int(t["SubscriptionId"]) == sub && J.Str(t["UserId"]) != a.UserId && Archived(t) == archived)));
            }
            app.MapGet("api/template/shared/list/info/{sub}", (HttpContext c) => Shared(c, false));
            app.MapGet("api/template/archived/shared/list/info/{sub}", (HttpContext c) => Shared(c, true));

            IResult Children(HttpContext c, bool archived)
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                int sub = RouteInt(c, "sub");
                if (sub == 0 || sub != a.SubscriptionId) return Fail("No subscription found.", 404);
                var childUsers = s.Accounts.Values.Where(x => x.Subscription != null && J.Int(x.Subscription["ParentId"]) == sub).Select(x => x.UserId).ToHashSet();
                return Ok(Infos(s.Templates.Where(t => childUsers.Contains(J.Str(t["UserId"])) && Archived(t) == archived)));
            }
            app.MapGet("api/template/list/info/child/{sub}", (HttpContext c) => Children(c, false));
            app.MapGet("api/template/archived/list/info/child/{sub}", (HttpContext c) => Children(c, true));

            app.MapGet("api/template/details/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var t = Template(a, RouteInt(c, "id"));
                if (t == null) return Fail("Template not found.", 404);
                return Ok(J.Pick(t, "TemplateId", "TemplateName", "LastModifiedDate", "CreatedDate", "UserId", "Slides", "TemplateMetaData", "AudienceView", "TemplateTags", "TemplateSettings"));
            });

            async Task<IResult> SetArchived(HttpContext c, List<JsonObject> items, string idName, bool archived)
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                int id = J.Int(await Body(c.Request));
                var item = items.FirstOrDefault(x => J.Int(x[idName]) == id && J.Str(x["UserId"]) == a.UserId);
                if (item == null) return Fail("Not found.", 404);
                item["IsArchived"] = archived;
                item["LastModifiedDate"] = J.Now();
                return Ok(true);
            }
            app.MapPut("api/template/archive", async (HttpContext c) => await SetArchived(c, s.Templates, "TemplateId", true));
            app.MapPut("api/template/unarchive", async (HttpContext c) => await SetArchived(c, s.Templates, "TemplateId", false));

            app.MapGet("api/template/settings/default", (HttpContext c) =>
                Caller(c) == null ? Unauthorized() : Ok(Store.DefaultTemplateSettings()));

            app.MapGet("api/template/settings/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var t = Template(a, RouteInt(c, "id"));
                return t == null ? Fail("Template not found.", 404) : Ok(J.Clone(t["TemplateSettings"]));
            });

            app.MapPut("api/template/settings/update", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (await Body(c.Request) is not JsonObject b) return Fail("Settings are required.");
                var t = Template(a, J.Int(b["TemplateId"]));
                if (t == null) return Fail("Template not found.", 404);
                b["TemplateSettingId"] = J.Clone(t["TemplateSettings"]?["TemplateSettingId"]);
                b["LastModifiedDate"] = J.Now();
                t["TemplateSettings"] = b;
                t["LastModifiedDate"] = J.Now();
                return Ok(true);
            });

            app.MapGet("api/template/slide/details/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                int id = RouteInt(c, "id");
                var slide = Owned(a).SelectMany(t => J.Arr(t["Slides"]).OfType<JsonObject>()).FirstOrDefault(x => J.Int(x["SlideId"]) == id);
                return slide == null ? Fail("Slide not found.", 404) : Ok(J.Clone(slide));
            });

            app.MapPost("api/template/adhoc-slide", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (await Body(c.Request) is not JsonObject slide) return Fail("The slide is required.");
                var t = Template(a, J.Int(slide["TemplateId"]));
                if (t == null) return Fail("Template not found.", 404);
                var slides = J.Arr(t["Slides"]);
                slide["SlideId"] = s.NewId();
                slide["UserId"] = a.UserId;
                slide["IsVisible"] ??= true;
                if (J.Int(slide["SlideOrdinal"]) == 0) slide["SlideOrdinal"] = slides.Count + 1;
                slides.Add(slide);
                t["LastModifiedDate"] = J.Now();
                // The hub tells the operator and the participants of a slide added to an open polling's template.
                var polling = s.Pollings.LastOrDefault(p => J.Bool(p["IsOpen"]) && J.Int(p["TemplateId"]) == J.Int(t["TemplateId"]) && J.Str(p["UserId"]) == a.UserId);
                if (!string.IsNullOrEmpty(hub) && polling != null)
                {
                    var told = (JsonObject)J.Clone(slide);
                    told["AnswerOptions"] = AnswerCount(slide);
                    await PostToHub("AddAdhocSlide", new JsonObject { ["AccessKey"] = J.Clone(polling["AccessKey"]), ["Slide"] = told }, polling);
                }
                return Ok(J.Clone(slide));
            });

            app.MapPost("api/template/tag/create", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                var t = Template(a, J.Int(b?["TemplateId"]));
                var tag = s.Tags.FirstOrDefault(x => J.Int(x["TagId"]) == J.Int(b?["TagId"]));
                if (t == null || tag == null) return Fail("Template or tag not found.", 404);
                int id = s.NewId();
                J.Arr(t["TemplateTags"]).Add(new JsonObject { ["TemplateTagId"] = id, ["TagId"] = J.Clone(tag["TagId"]), ["Name"] = J.Clone(tag["Name"]) });
                t["LastModifiedDate"] = J.Now();
                return Ok(id);
            });

            app.MapGet("api/template/last/sync/{sub}/{date}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                int sub = RouteInt(c, "sub");
                if (sub != a.SubscriptionId) return Fail("No subscription found.", 404);
                string text = Route(c, "date").Replace("-", "/");
                if (!DateTime.TryParse(text, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out var since)
                    && !DateTime.TryParse(text, System.Globalization.CultureInfo.GetCultureInfo("en-US"), System.Globalization.DateTimeStyles.None, out since))
                    return Fail("The date is not understood.");
                var ids = s.Templates.Where(t => (J.Str(t["UserId"]) == a.UserId || (sub > 0 && J.Int(t["SubscriptionId"]) == sub)) && J.Date(t["LastModifiedDate"]) > since)
                    .Select(t => (JsonNode)J.Int(t["TemplateId"]));
                return Ok(J.Array(ids));
            });

            // ---------------------------------------------------------------- tags
            app.MapPost("api/tag/create", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                string name = J.Str(b?["Name"]);
                if (string.IsNullOrEmpty(name)) return Fail("Name is required.");
                if (s.Tags.Any(x => J.Str(x["Name"]) == name && J.Int(x["SubscriptionId"]) == J.Int(b["SubscriptionId"]))) return Fail("The tag exists.");
                int id = s.NewId();
                s.Tags.Add(new JsonObject { ["TagId"] = id, ["Name"] = name, ["SubscriptionId"] = J.Int(b["SubscriptionId"]), ["IsSystemGenerated"] = false });
                return Ok(id);
            });

            app.MapGet("api/tag/by/name/{name}/{sub}", (HttpContext c) =>
            {
                if (Caller(c) == null) return Unauthorized();
                var tag = s.Tags.FirstOrDefault(x => J.Str(x["Name"]) == Route(c, "name") && J.Int(x["SubscriptionId"]) == RouteInt(c, "sub"));
                return tag == null ? Fail("Tag not found.", 404) : Ok(J.Pick(tag, "TagId", "Name"));
            });

            app.MapGet("api/tag/list/{systemGenerated}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                bool system = bool.TryParse(Route(c, "systemGenerated"), out var f) && f;
                return Ok(J.Array(s.Tags.Where(x => J.Bool(x["IsSystemGenerated"]) == system && (system || J.Int(x["SubscriptionId"]) == a.SubscriptionId))
                    .Select(x => (JsonNode)J.Pick(x, "TagId", "Name"))));
            });

            // ---------------------------------------------------------------- polling
            JsonObject Polling(Account a, int id) => s.Pollings.FirstOrDefault(p => J.Int(p["PollingDataId"]) == id && J.Str(p["UserId"]) == a.UserId);
            string JoinKey(Account a)
            {
                string key = J.Str(a.Subscription?["AccessKeyNew"]);
                return string.IsNullOrEmpty(key) ? a.UserId.Replace("-", "").Substring(0, 8).ToUpperInvariant() : key;
            }

            // The live polling hub (the --hub start option; none given, none is told) learns a polling's
            // slides as it starts, the ones the presenter steps through: visible, by slide ordinal.
            int AnswerCount(JsonObject slide) => J.Arr(slide["Questions"]).OfType<JsonObject>().FirstOrDefault() is JsonObject q ? J.Arr(q["Answers"]).Count : 0;
            async Task TellHub(JsonObject polling, JsonObject template)
            {
                var shown = J.Arr(template["Slides"]).OfType<JsonObject>().Where(x => x["IsVisible"] == null || J.Bool(x["IsVisible"])).OrderBy(x => J.Int(x["SlideOrdinal"]));
                var detail = new JsonObject { ["AccessKey"] = J.Clone(polling["AccessKey"]), ["PollingDataId"] = J.Clone(polling["PollingDataId"]),
                    ["PolledSlides"] = J.Array(shown.Select((x, i) => (JsonNode)new JsonObject { ["PollOrdinal"] = i + 1, ["PollAnswerCount"] = AnswerCount(x) })) };
                await PostToHub("SaveRunningPollingSessionDetail", detail, polling);
            }
            async Task PostToHub(string route, JsonObject body, JsonObject polling)
            {
                try
                {
                    using var content = new StringContent(body.ToJsonString(), Encoding.UTF8, "application/json");
                    (await HubClient.PostAsync(new Uri(new Uri(hub), "pollinghub/" + route), content)).EnsureSuccessStatusCode();
                }
                catch (Exception ex) { Console.Error.WriteLine("The polling hub was not told of polling " + J.Str(polling["PollingDataId"]) + ": " + ex.Message); }
            }

            async Task<JsonObject> StartPolling(Account a, JsonObject template, int participantListId)
            {
                foreach (var open in s.Pollings.Where(p => J.Str(p["UserId"]) == a.UserId && J.Bool(p["IsOpen"]))) open["IsOpen"] = false;
                var slides = J.Array(J.Arr(template["Slides"]).OfType<JsonObject>().Select((x, i) => (JsonNode)new JsonObject
                {
                    ["SlideId"] = J.Int(x["SlideId"]),
                    ["SlideOrdinal"] = J.Int(x["SlideOrdinal"]),
                    ["PollOrdinal"] = i + 1,
                    ["PollAnswerCount"] = AnswerCount(x),
                    ["StartDate"] = J.Now(),
                    ["EndDate"] = J.Now(),
                    ["ImageURL"] = J.Clone(x["URL"]),
                    ["ParticipantsResponse"] = new JsonArray()
                }));
                var polling = new JsonObject
                {
                    ["PollingDataId"] = s.NewId(),
                    ["TemplateId"] = J.Int(template["TemplateId"]),
                    ["participantListId"] = participantListId,
                    ["UserId"] = a.UserId,
                    ["AccessKey"] = JoinKey(a),
                    ["PollingToken"] = Guid.NewGuid().ToString("N"),
                    ["IsOpen"] = true,
                    ["TemplateName"] = J.Clone(template["TemplateName"]),
                    ["StartDate"] = J.Now(),
                    ["EndDate"] = J.Now(),
                    ["LastModifiedDate"] = J.Now(),
                    ["TemplateMetaData"] = J.Array(J.Arr(template["TemplateMetaData"]).OfType<JsonObject>().Select(m => (JsonNode)J.Pick(m, "MetaDataKey", "MetaDataValue", "IsRequired", "ValueType"))),
                    ["PolledSlides"] = slides,
                    ["PollingSessionMessages"] = new JsonArray(),
                    ["Participants"] = new JsonArray()
                };
                s.Pollings.Add(polling);
                if (!string.IsNullOrEmpty(hub)) await TellHub(polling, template);
                return J.Pick(polling, "AccessKey", "PollingDataId", "TemplateId");
            }

            app.MapPost("api/polling/start", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var t = Template(a, J.Int(await Body(c.Request)));
                return t == null ? Fail("Template not found.", 404) : Ok(await StartPolling(a, t, 0));
            });

            app.MapPost("api/polling/with/pl/start", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                var t = Template(a, J.Int(b?["templateId"]));
                int listId = J.Int(b?["participantListId"]);
                if (t == null || !a.Groups.Any(g => J.Int(g["ParticipantListId"]) == listId)) return Fail("Template or participant list not found.", 404);
                return Ok(await StartPolling(a, t, listId));
            });

            app.MapGet("api/polling/open/details/by/accesskey/{key}", (HttpContext c) =>
            {
                var p = s.Pollings.LastOrDefault(x => J.Bool(x["IsOpen"]) && string.Equals(J.Str(x["AccessKey"]), Route(c, "key"), StringComparison.OrdinalIgnoreCase));
                return p == null ? Fail("No open polling session has this access key.", 404) : Ok(J.Pick(p, "AccessKey", "PollingDataId", "TemplateId", "PollingToken"));
            });

            app.MapPost("api/polling/participant/save", async (HttpContext c) =>
            {
                string auth = c.Request.Headers["Authorization"].ToString();
                var p = s.Pollings.FirstOrDefault(x => J.Bool(x["IsOpen"]) && auth == "Bearer " + J.Str(x["PollingToken"]));
                if (p == null) return Unauthorized();
                if (await Body(c.Request) is not JsonObject b || string.IsNullOrEmpty(J.Str(b["ParticipantName"]))) return Fail("ParticipantName is required.");
                if (J.Int(b["PollingDataId"]) != J.Int(p["PollingDataId"])) return Fail("The polling session does not match.");
                int id = s.NewId();
                b["PollingParticipantId"] = id;
                J.Arr(p["Participants"]).Add(b);
                return Ok(id);
            });

            app.MapPost("api/polling/participant/response/save", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                int participantId = J.Int(b?["PollingParticipantId"]);
                var p = s.Pollings.FirstOrDefault(x => J.Str(x["UserId"]) == a.UserId && J.Arr(x["Participants"]).Any(y => J.Int(y["PollingParticipantId"]) == participantId));
                var slide = p == null ? null : J.Arr(p["PolledSlides"]).OfType<JsonObject>().FirstOrDefault(x => J.Int(x["SlideId"]) == J.Int(b["PolledSlideId"]));
                if (slide == null) return Fail("Participant or polled slide not found.", 404);
                J.Arr(slide["ParticipantsResponse"]).Add(J.Pick((JsonObject)b, "KeypadId", "ParticipantKey", "Date", "AnswerOrdinal"));
                p["LastModifiedDate"] = J.Now();
                return Ok(s.NewId());
            });

            app.MapPost("api/polling/metadata/add", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var items = J.Arr(await Body(c.Request)).OfType<JsonObject>().ToList();
                var targets = items.Select(m => Polling(a, J.Int(m["PollingDataId"]))).ToList();
                if (items.Count == 0 || targets.Any(t => t == null)) return Fail("Polling data not found.", 404);
                for (int i = 0; i < items.Count; i++)
                    J.Arr(targets[i]["TemplateMetaData"]).Add(J.Pick(items[i], "MetaDataKey", "MetaDataValue", "IsRequired", "ValueType"));
                return Ok(true);
            });

            app.MapPost("api/polling/data/upload-with-tags", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (await Body(c.Request) is not JsonObject b) return Fail("Polling data is required.");
                var template = Template(a, J.Int(b["TemplateId"]));
                var p = Polling(a, J.Int(b["PollingDataId"]));
                if (p == null)
                {
                    p = new JsonObject { ["PollingDataId"] = s.NewId(), ["UserId"] = a.UserId, ["Participants"] = new JsonArray(),
                        ["TemplateMetaData"] = J.Array(J.Arr(template?["TemplateMetaData"]).OfType<JsonObject>().Select(m => (JsonNode)J.Pick(m, "MetaDataKey", "MetaDataValue", "IsRequired", "ValueType"))) };
                    s.Pollings.Add(p);
                }
                var templateSlides = J.Arr(template?["Slides"]).OfType<JsonObject>().ToList();
                p["TemplateId"] = J.Int(b["TemplateId"]);
                p["TemplateName"] = J.Str(b["SessionName"]) ?? J.Str(template?["TemplateName"]);
                p["IsOpen"] = false;
                p["IsArchived"] = J.Bool(b["IsArchived"]);
                p["StartDate"] = J.Clone(b["StartDate"]);
                p["EndDate"] = J.Clone(b["EndDate"]);
                p["LastModifiedDate"] = J.Now();
                p["PolledSlides"] = J.Array(J.Arr(b["PolledSlidesViewModel"]).OfType<JsonObject>().Select(x =>
                {
                    var slide = templateSlides.FirstOrDefault(t => J.Int(t["SlideOrdinal"]) == J.Int(x["SlideOrdinal"]));
                    var o = J.Pick(x, "SlideOrdinal", "PollOrdinal", "PollAnswerCount", "StartDate", "EndDate", "ParticipantsResponse");
                    o["SlideId"] = slide == null ? 0 : J.Int(slide["SlideId"]);
                    o["ImageURL"] = J.Clone(slide?["URL"]);
                    o["ParticipantsResponse"] ??= new JsonArray();
                    return (JsonNode)o;
                }));
                p["PollingSessionMessages"] = J.Clone(J.Arr(b["PollingSessionMessagesViewModel"]));
                J.Arr(p["Participants"]);
                foreach (var participant in J.Arr(b["PollingParticipantsViewModel"])) J.Arr(p["Participants"]).Add(J.Clone(participant));
                p["Tags"] = J.Clone(J.Arr(b["PollingSessionTagAddViewModel"]));
                p["NonPolledTopics"] = J.Clone(J.Arr(b["NonPolledTopics"]));
                return Ok(J.Int(p["PollingDataId"]));
            });

            IEnumerable<JsonObject> Pollings(Account a, bool archived, bool deleted) =>
                s.Pollings.Where(p => J.Str(p["UserId"]) == a.UserId && J.Bool(p["IsArchived"]) == archived && J.Bool(p["IsDeleted"]) == deleted);
            JsonNode PollingInfo(JsonObject p)
            {
                var o = J.Pick(p, "LastModifiedDate", "TemplateName", "PollingDataId");
                o["PollingStartDate"] = J.Clone(p["StartDate"]);
                o["PollingEndDate"] = J.Clone(p["EndDate"]);
                return o;
            }

            app.MapGet("api/polling/data/list/info", (HttpContext c) =>
            {
                var a = Caller(c);
                return a == null ? Unauthorized() : Ok(J.Array(Pollings(a, false, false).Select(PollingInfo)));
            });

            app.MapGet("api/polling/data/archived/list/info", (HttpContext c) =>
            {
                var a = Caller(c);
                return a == null ? Unauthorized() : Ok(J.Array(Pollings(a, true, false).Select(PollingInfo)));
            });

            app.MapGet("api/polling/data/deleted/list", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                return Ok(J.Array(s.Pollings.Where(p => J.Str(p["UserId"]) == a.UserId && J.Bool(p["IsDeleted"])).Select(p =>
                {
                    var o = (JsonObject)PollingInfo(p);
                    o["ImageUrl"] = J.Clone(J.Arr(p["PolledSlides"]).OfType<JsonObject>().FirstOrDefault()?["ImageURL"]);
                    o["TemplateMetaData"] = J.Clone(p["TemplateMetaData"]);
                    return (JsonNode)o;
                })));
            });

            app.MapGet("api/polling/data/details/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var p = Polling(a, RouteInt(c, "id"));
                return p == null ? Fail("Polling data not found.", 404) : Ok(J.Pick(p, "PollingDataId", "TemplateId", "participantListId", "StartDate", "EndDate",
                    "LastModifiedDate", "TemplateName", "TemplateMetaData", "PolledSlides", "PollingSessionMessages"));
            });

            app.MapPut("api/polling/data/archive", async (HttpContext c) => await SetArchived(c, s.Pollings, "PollingDataId", true));
            app.MapPut("api/polling/data/unarchive", async (HttpContext c) => await SetArchived(c, s.Pollings, "PollingDataId", false));

            app.MapDelete("api/polling/data/delete/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var p = Polling(a, RouteInt(c, "id"));
                if (p == null) return Fail("Polling data not found.", 404);
                p["IsDeleted"] = true;
                p["IsOpen"] = false;
                return Ok(true);
            });

            // ---------------------------------------------------------------- moderators
            app.MapPost("api/moderator/list", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                if (a.Subscription == null) return Fail("No subscription found.", 404);
                return Ok(J.Array(s.Accounts.Values.Where(x => x != a && x.SubscriptionId == a.SubscriptionId)
                    .Select(x => (JsonNode)new JsonObject { ["Id"] = x.UserId, ["Email"] = x.AccessKey, ["IsSelected"] = false })));
            });

            app.MapPost("api/moderator/send/session/invitation", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                var p = Polling(a, J.Int(b?["PollingDataId"]));
                if (p == null) return Fail("Polling data not found.", 404);
                p["InvitedModerators"] = J.Clone(J.Arr(b["ModeratorIdList"]));
                return Ok(true);
            });

            // ---------------------------------------------------------------- participants
            JsonObject Column(Account a, string title)
            {
                var column = a.GlobalColumns.FirstOrDefault(x => J.Str(x["ColumnTitle"]) == title);
                if (column == null)
                {
                    column = new JsonObject { ["GlobalListMetaDataId"] = s.NewId(), ["ColumnTitle"] = title, ["IsEditable"] = true, ["IsVisible"] = true,
                        ["IsOperatorVisible"] = true, ["IsIdentifyingColumn"] = false, ["OfflineSupport"] = false };
                    a.GlobalColumns.Add(column);
                }
                return column;
            }

            void AddRows(Account a, IEnumerable<JsonObject> rows)
            {
                foreach (var row in rows)
                {
                    string key = J.Str(row["Key"]);
                    if (string.IsNullOrEmpty(key) || string.IsNullOrEmpty(J.Str(row["ParticipantUniqueId"]))) continue;
                    Column(a, key);
                    a.GlobalRows.RemoveAll(x => J.Str(x["ParticipantUniqueId"]) == J.Str(row["ParticipantUniqueId"]) && J.Str(x["Key"]) == key);
                    a.GlobalRows.Add(J.Pick(row, "ParticipantUniqueId", "Key", "Value", "WeightedResponse"));
                }
            }

            app.MapPost("api/participant/management/globalList/participant/range/create", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var people = J.Arr(await Body(c.Request)).OfType<JsonArray>().ToList();
                if (people.Count == 0) return Fail("No participants were sent.");
                AddRows(a, people.SelectMany(p => p.OfType<JsonObject>()));
                return Ok(people.Count);
            });

            app.MapPost("api/participant/management/globalList/participant/create", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var rows = J.Arr(await Body(c.Request)).SelectMany(x => x is JsonArray inner ? inner.OfType<JsonObject>() : x is JsonObject o ? new[] { o } : Enumerable.Empty<JsonObject>()).ToList();
                if (rows.Count == 0) return Fail("No participants were sent.");
                AddRows(a, rows);
                return Ok(true);
            });

            app.MapPost("api/participant/management/globalList/participant/validate", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                // The sent key/value pairs, either at the top or in any list of the body, must all match one participant.
                var pairs = (b is JsonObject o ? new[] { o }.Concat(o.Select(kv => kv.Value).OfType<JsonArray>().SelectMany(x => x.OfType<JsonObject>())) : Enumerable.Empty<JsonObject>())
                    .Where(x => !string.IsNullOrEmpty(J.Str(x["Key"]))).ToList();
                if (pairs.Count == 0) return Fail("Nothing to validate.");
                var match = a.GlobalRows.GroupBy(r => J.Str(r["ParticipantUniqueId"])).FirstOrDefault(g =>
                    pairs.All(p => g.Any(r => J.Str(r["Key"]) == J.Str(p["Key"]) && string.Equals(J.Str(r["Value"]), J.Str(p["Value"]), StringComparison.OrdinalIgnoreCase))));
                return match == null ? Fail("Participant not found.", 404) : Ok(match.Key);
            });

            JsonObject GlobalList(Account a)
            {
                if (a.GlobalListId == 0) a.GlobalListId = s.NewId();
                return new JsonObject { ["GlobalListId"] = a.GlobalListId, ["GlobalListMetaData"] = J.Array(a.GlobalColumns.Select(x => J.Clone(x))) };
            }

            app.MapGet("api/participant/management/globaList/metaData", (HttpContext c) =>
            {
                var a = Caller(c);
                return a == null ? Unauthorized() : Ok(GlobalList(a));
            });

            app.MapPost("api/participant/management/globaList/metaData/update", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                if (b == null || J.Int(b["GlobalListId"]) != a.GlobalListId || a.GlobalListId == 0) return Fail("Global list not found.", 404);
                void Set(string list, string flag, bool value)
                {
                    foreach (var id in J.Arr(b[list]).Select(J.Int))
                        if (a.GlobalColumns.FirstOrDefault(x => J.Int(x["GlobalListMetaDataId"]) == id) is JsonObject col) col[flag] = value;
                }
                Set("VisibleColumnIds", "IsVisible", true);
                Set("HiddenColumnIds", "IsVisible", false);
                Set("OperatorVisibleColumnIds", "IsOperatorVisible", true);
                Set("OperatorHiddenColumnIds", "IsOperatorVisible", false);
                Set("IdentifyingColumnIds", "IsIdentifyingColumn", true);
                Set("NonIdentifyingColumnIds", "IsIdentifyingColumn", false);
                if (b["OfflineSupportColumnId"] != null)
                    foreach (var col in a.GlobalColumns) col["OfflineSupport"] = J.Int(col["GlobalListMetaDataId"]) == J.Int(b["OfflineSupportColumnId"]);
                return Ok(true);
            });

            app.MapPost("api/participant/management/globalList/identifyingColumn", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                return Ok(J.Array(a.GlobalColumns.Where(x => J.Bool(x["IsIdentifyingColumn"])).Select(x => J.Clone(x["ColumnTitle"]))));
            });

            app.MapGet("api/participant/management/verify-offline-support-column/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var column = a.GlobalColumns.FirstOrDefault(x => J.Int(x["GlobalListMetaDataId"]) == RouteInt(c, "id"));
                if (column == null) return Fail("Column not found.", 404);
                // Offline (keypad) support needs a value in this column for every participant, each different.
                var people = a.GlobalRows.Select(r => J.Str(r["ParticipantUniqueId"])).Distinct().ToList();
                var values = a.GlobalRows.Where(r => J.Str(r["Key"]) == J.Str(column["ColumnTitle"])).Select(r => J.Str(r["Value"])).ToList();
                bool valid = values.Count == people.Count && values.All(v => !string.IsNullOrWhiteSpace(v)) && values.Distinct().Count() == values.Count;
                return valid ? Ok(true) : Fail("Every participant needs a different value in this column.");
            });

            JsonObject Group(Account a, int id) => a.Groups.FirstOrDefault(g => J.Int(g["ParticipantListId"]) == id);

            app.MapPost("api/participant/management/participantGroup/create", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                if (string.IsNullOrEmpty(J.Str(b?["Name"]))) return Fail("Name is required.");
                int id = s.NewId();
                a.Groups.Add(new JsonObject { ["ParticipantListId"] = id, ["Name"] = J.Str(b["Name"]), ["CreatedDate"] = J.Now(),
                    ["ParticipantUniqueIds"] = J.Clone(J.Arr(b["ParticipantUniqueIds"])), ["MetaData"] = new JsonArray() });
                return Ok(id);
            });

            app.MapPost("api/participant/management/participantGroup/participant/add", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                var g = Group(a, J.Int(b?["ParticipantGroupId"]));
                if (g == null) return Fail("Participant group not found.", 404);
                var members = J.Arr(g["ParticipantUniqueIds"]);
                foreach (var uid in J.Arr(b["ParticipantUniqueIds"]).Select(J.Str).Where(u => !members.Any(m => J.Str(m) == u))) members.Add(uid);
                return Ok(true);
            });

            app.MapGet("api/participant/management/participantGroups/list", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                return Ok(J.Array(a.Groups.Select(g =>
                {
                    var o = J.Pick(g, "ParticipantListId", "Name", "CreatedDate");
                    o["ParticipantCount"] = J.Arr(g["ParticipantUniqueIds"]).Count;
                    return (JsonNode)o;
                })));
            });

            app.MapGet("api/participant/management/participantGroup/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var g = Group(a, RouteInt(c, "id"));
                if (g == null) return Fail("Participant group not found.", 404);
                var members = J.Arr(g["ParticipantUniqueIds"]).Select(J.Str).ToHashSet();
                var data = a.GlobalRows.Where(r => members.Contains(J.Str(r["ParticipantUniqueId"]))).Select(r =>
                {
                    var o = J.Pick(r, "ParticipantUniqueId", "Key", "Value", "WeightedResponse");
                    o["IsOperatorVisible"] = J.Bool(Column(a, J.Str(r["Key"]))["IsOperatorVisible"]);
                    return (JsonNode)o;
                });
                var result = J.Pick(g, "ParticipantListId", "Name", "CreatedDate");
                result["ParticipantListData"] = J.Array(data);
                return Ok(result);
            });

            app.MapGet("api/participant/management/participantGroup/columnNames/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var g = Group(a, RouteInt(c, "id"));
                if (g == null) return Fail("Participant group not found.", 404);
                var members = J.Arr(g["ParticipantUniqueIds"]).Select(J.Str).ToHashSet();
                return Ok(J.Array(a.GlobalRows.Where(r => members.Contains(J.Str(r["ParticipantUniqueId"]))).Select(r => J.Str(r["Key"])).Distinct().Select(k => (JsonNode)k)));
            });

            app.MapGet("api/participant/management/participantGroup/metaData/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var g = Group(a, RouteInt(c, "id"));
                return g == null ? Fail("Participant group not found.", 404) : Ok(J.Clone(g["MetaData"]));
            });

            app.MapPost("api/participant/management/participantGroup/metaData/update", async (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                var b = await Body(c.Request);
                var g = Group(a, J.Int(b?["ParticipantListId"]));
                if (g == null) return Fail("Participant group not found.", 404);
                g["MetaData"] = J.Array(J.Arr(b["ParticipantListMetaData"]).OfType<JsonObject>().Select(m => (JsonNode)J.Pick(m, "Key", "Value", "CategoryColor")));
                return Ok(true);
            });

            app.MapGet("api/participantlist/join/participant/info/by/pollParticipant/{id}", (HttpContext c) =>
            {
                var a = Caller(c);
                if (a == null) return Unauthorized();
                int id = RouteInt(c, "id");
                var participant = s.Pollings.Where(p => J.Str(p["UserId"]) == a.UserId).SelectMany(p => J.Arr(p["Participants"]).OfType<JsonObject>())
                    .FirstOrDefault(x => J.Int(x["PollingParticipantId"]) == id);
                if (participant == null) return Fail("Participant not found.", 404);
                var info = J.Pick(participant, "PollingParticipantId", "ParticipantName", "ParticipantKey", "ParticipantUniqueId");
                foreach (var row in a.GlobalRows.Where(r => J.Str(r["ParticipantUniqueId"]) == J.Str(participant["ParticipantUniqueId"])))
                    info[J.Str(row["Key"])] = J.Clone(row["Value"]);
                return Ok(info);
            });

            // ---------------------------------------------------------------- uploads (tus 1.0.0)
            app.MapPost("files", (HttpContext c) => CreateUpload(c, s));
            app.MapMethods("files/{id}", new[] { "HEAD" }, (HttpContext c) =>
            {
                // An unknown upload gets a bare 404 here, without the Tus-Resumable header that
                // tus 1.0.0 puts on every response other than OPTIONS. The 415, 409 and 400
                // answers of PATCH and the 400 of creation go out the same way.
                if (!s.Uploads.TryGetValue(Route(c, "id"), out var u)) return Results.NotFound();
                c.Response.Headers["Tus-Resumable"] = "1.0.0";
                // No Upload-Metadata header comes back on HEAD, though the tus creation extension
                // has HEAD answers carry the metadata an upload was created with.
                c.Response.Headers["Upload-Offset"] = u.Data.Length.ToString();
                c.Response.Headers["Upload-Length"] = u.Length.ToString();
                c.Response.Headers["Cache-Control"] = "no-store";
                return Results.Ok();
            });
            app.MapMethods("files/{id}", new[] { "PATCH" }, async (HttpContext c) =>
            {
                if (!s.Uploads.TryGetValue(Route(c, "id"), out var u)) return Results.NotFound();
                if (c.Request.ContentType != "application/offset+octet-stream") return Results.StatusCode(415);
                if (!long.TryParse(c.Request.Headers["Upload-Offset"], out var offset) || offset != u.Data.Length) return Results.Conflict();
                await c.Request.Body.CopyToAsync(u.Data);
                if (u.Data.Length > u.Length) { u.Data.SetLength(offset); return Results.BadRequest(); }
                c.Response.Headers["Tus-Resumable"] = "1.0.0";
                c.Response.Headers["Upload-Offset"] = u.Data.Length.ToString();
                return Results.NoContent();
            });

            // ---------------------------------------------------------------- web app
            // The real web app renders each slide of the uploaded deck to an image. The renderer is not
            // rebuilt: the template gets one slide per slide of the deck, without an image.
            app.MapPost("MySubscription/ProcessTemplateByFileIds", async (HttpContext c) =>
            {
                var b = await Body(c.Request);
                var empty = Results.Content("[]", "application/json", null, 400);
                if (!s.Accounts.TryGetValue(J.Str(b?["AccessKey"]) ?? "", out var a) || a.Password != J.Str(b["Password"]))
                    return Results.Content("[]", "application/json", null, 401);
                var ids = new List<string>();
                foreach (var item in J.Arr(b["Metadata"]).OfType<JsonObject>())
                {
                    if (!s.Uploads.TryGetValue(J.Str(item["FileId"]) ?? "", out var u) || u.Data.Length != u.Length) return empty;
                    int slideCount;
                    try
                    {
                        using var zip = new ZipArchive(new MemoryStream(u.Data.ToArray()), ZipArchiveMode.Read);
                        slideCount = zip.Entries.Count(e => Regex.IsMatch(e.FullName, @"^ppt/slides/slide\d+\.xml$"));
                    }
                    catch (InvalidDataException) { return empty; }
                    var template = J.Obj();
                    template["TemplateName"] = J.Str(item["SessionName"]) ?? u.FileName;
                    template["FileId"] = J.Str(item["FileId"]);
                    template["Slides"] = J.Array(Enumerable.Range(1, slideCount).Select(i => (JsonNode)new JsonObject { ["SlideOrdinal"] = i }));
                    template["TemplateMetaData"] = J.Array(J.Arr(item["KVP"]).OfType<JsonObject>().Select(kv =>
                        (JsonNode)new JsonObject { ["MetaDataKey"] = J.Str(kv["Key"]), ["MetaDataValue"] = J.Str(kv["Value"]) }));
                    ids.Add(J.Int(NewTemplate(a, template)["TemplateId"]).ToString());
                }
                return Results.Json(ids);
            });
        }

        private static IResult CreateUpload(HttpContext c, Store s)
        {
            // Only a known length is accepted here. A creation request that sends
            // Upload-Defer-Length instead (the tus creation-defer-length extension) gets 400 in
            // this stub.
            if (!long.TryParse(c.Request.Headers["Upload-Length"], out var length) || length < 0) return Results.BadRequest();
            string fileName = null;
            foreach (var pair in c.Request.Headers["Upload-Metadata"].ToString().Split(',', StringSplitOptions.RemoveEmptyEntries))
            {
                var parts = pair.Trim().Split(' ');
                // Of the Base64 Upload-Metadata pairs, only filename is kept, and any other key
                // the client sends is dropped.
                if (parts[0] == "filename" && parts.Length > 1) fileName = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(parts[1]));
            }
            string id = Guid.NewGuid().ToString("N");
            s.Uploads[id] = new Upload { Length = length, FileName = fileName };
            c.Response.Headers["Tus-Resumable"] = "1.0.0";
            c.Response.Headers["Location"] = "/files/" + id;
            return Results.StatusCode(201);
        }
    }
}
