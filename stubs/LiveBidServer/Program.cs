// Stand-in for the servers the LiveBid app talks to: the six LiveBid SOAP services, the main app's Web API
// (Token, Account, AuctionEvent, Parameter), the images under LiveBidUrl, the WebRTC player page, and the
// auction conductor on IRC. Bound to 127.0.0.1; everything comes from livebid-data.json (or the file named
// as the first argument).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Routing;
using Microsoft.Extensions.DependencyInjection;
using Newtonsoft.Json;
using SoapCore;
using SoapCore.Extensibility;

namespace LiveBidServer
{
    /// <summary>
    /// Builds one LiveBidStore and one Conductor and registers them, the six SOAP services and a
    /// SOAP header inspector as singletons. It then maps the SOAP endpoints and the Web API, image
    /// and player routes onto the store, listens on ServerUrl, and starts the conductor before
    /// app.Run blocks.
    /// </summary>
    public static class Program
    {
        public static void Main(string[] args)
        {
            var store = new LiveBidStore(args.Length > 0 ? args[0] : Path.Combine(AppContext.BaseDirectory, "livebid-data.json"));
            var conductor = new Conductor(store);

            var builder = WebApplication.CreateBuilder();
            builder.WebHost.UseUrls(store.Data.ServerUrl);
            builder.Services.AddSoapCore();
            builder.Services.AddHttpContextAccessor();
            builder.Services.AddSingleton<IMessageInspector2, TokenHeaderInspector>();
            builder.Services.AddSingleton(store);
            builder.Services.AddSingleton(conductor);
            builder.Services.AddSingleton<AuthenticationService>();
            builder.Services.AddSingleton<ConfigurationService>();
            builder.Services.AddSingleton<EventService>();
            builder.Services.AddSingleton<LaneEventService>();
            builder.Services.AddSingleton<AuctionItemService>();
            builder.Services.AddSingleton<GoodsService>();
            var app = builder.Build();
            IEndpointRouteBuilder endpoints = app;

            endpoints.UseSoapEndpoint<AuthenticationService>("/LiveBid/AuthenticationServiceServer.svc", new SoapEncoderOptions(), SoapSerializer.DataContractSerializer);
            endpoints.UseSoapEndpoint<ConfigurationService>("/LiveBid/ConfigurationServiceServer.svc", new SoapEncoderOptions(), SoapSerializer.DataContractSerializer);
            endpoints.UseSoapEndpoint<EventService>("/LiveBid/EventServiceServer.svc", new SoapEncoderOptions(), SoapSerializer.DataContractSerializer);
            endpoints.UseSoapEndpoint<LaneEventService>("/LiveBid/LaneEventServiceServer.svc", new SoapEncoderOptions(), SoapSerializer.DataContractSerializer);
            endpoints.UseSoapEndpoint<AuctionItemService>("/LiveBid/AuctionItemServiceServer.svc", new SoapEncoderOptions(), SoapSerializer.DataContractSerializer);
            endpoints.UseSoapEndpoint<GoodsService>("/LiveBid/GoodsServiceServer.svc", new SoapEncoderOptions(), SoapSerializer.DataContractSerializer);

            // Main Web API: OAuth2 password grant, then calls with "Authorization: Bearer <token>".
            app.MapPost("/Token", async (HttpRequest request) =>
            {
                var form = await request.ReadFormAsync();
                string token = form["grant_type"] == "password" ? store.SignIn(form["username"], form["password"]) : null;
                if (token == null)
                {
                    return Results.Json(new { error = "invalid_grant", error_description = "The user name or password is incorrect." }, statusCode: 400);
                }
                UserRecord user = store.FindUser(form["username"]);
                return Results.Json(new
                {
                    access_token = token,
                    user.UserCode,
                    user.SellerCode,
                    store.Data.CompanyCode,
                });
            });
            app.MapGet("/api/Account/GetLiveBidToken", (HttpRequest request) =>
            {
                UserRecord user = store.UserOfBearer(request.Headers.Authorization);
                return user == null ? Results.Unauthorized() : Results.Json(store.IssueLiveBidToken(user.UserCode));
            });
            app.MapPost("/api/AuctionEvent/RegisterAuctionEventFromLiveBid/", async (HttpRequest request) =>
            {
                UserRecord user = store.UserOfBearer(request.Headers.Authorization);
                if (user == null)
                {
                    return Results.Unauthorized();
                }
                var eventIds = JsonConvert.DeserializeObject<List<long>>(await new StreamReader(request.Body).ReadToEndAsync());
                return Results.Json(eventIds.Select(id => store.Register(id, user.UserCode)).ToList());
            });
            app.MapGet("/api/AuctionEvent/GetAuctionEventList/", (HttpRequest request) =>
                store.UserOfBearer(request.Headers.Authorization) == null ? Results.Unauthorized()
                    : Results.Json(store.Data.Events.Select(e => new { Value = e.AuctionEventId.ToString(), Text = e.AuctionSiteDesc })));
            app.MapGet("/api/ProductDetail/GetProductDetailByItem/", (HttpRequest request, string companyCode, string itemCode) =>
            {
                if (store.UserOfBearer(request.Headers.Authorization) == null)
                {
                    return Results.Unauthorized();
                }
                string detail = store.ProductDetail(itemCode);
                return detail == null ? Results.NotFound() : Results.Content(detail, "application/json");
            });
            app.MapGet("/api/Parameter/GetLastestVersion", (int currentVersion, string device) =>
            {
                AppVersion latest;
                return Results.Json(store.Data.LatestVersion.TryGetValue(device, out latest) && currentVersion < latest.VersionCode ? latest.Url : "");
            });
            app.MapGet("/api/Account/GetLogout/", (HttpRequest request) =>
            {
                if (store.UserOfBearer(request.Headers.Authorization) == null)
                {
                    return Results.Unauthorized();
                }
                store.SignOut(request.Headers.Authorization);
                return Results.Json(true);
            });

            // Images under LiveBidUrl: a blank placeholder for each image that the data names.
            string blank = Path.Combine(AppContext.BaseDirectory, "wwwroot", "blank.png");
            string imageRoot = new Uri(store.Data.Configuration.LiveBidUrl).AbsolutePath;
            app.MapGet(imageRoot + "{**file}", (string file) =>
                store.Data.GoodsImages.Any(i => i.FilePath + i.FileName == file) ? Results.File(blank, "image/png") : Results.NotFound());
            app.MapGet(new Uri(store.Data.Configuration.WebRTCPlayerURL).AbsolutePath, () =>
                Results.File(Path.Combine(AppContext.BaseDirectory, "wwwroot", "player.html"), "text/html"));

            conductor.Start();
            app.Run();
        }
    }
}
