/*
 * Tests SendAsyncWithToken against a local HttpListener that records each request and answers with
 * a chosen status and new_token header. The navigation service is registered in the XLabs
 * resolver, so a 401 shows up as a RedirectToLogin call. Each test starts Answer before sending,
 * so the listener is already waiting, and awaits it afterwards so the recorded request is in place
 * before the asserts. Token is static and shared, so each test sets it first.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Threading.Tasks;
using PRINETOR.Xamarin.Services;
using XLabs.Ioc;
using Xunit;

namespace SS.Xamarin.Tests
{
    public class HttpClientExtensionTests : IDisposable
    {
        class RecordingNavigation : INavigationService
        {
            public readonly List<bool> Redirects = new List<bool>();
            public void RedirectToLogin(bool isFromUnauthorized) { Redirects.Add(isFromUnauthorized); }
        }

        class Received
        {
            /// <summary>
            /// What the listener saw of one request: its method, Authorization and CurrentLanguage
            /// headers, and body.
            /// </summary>
            public string Method, Authorization, Language, Body;
        }

        readonly RecordingNavigation navigation = new RecordingNavigation();
        readonly HttpListener listener = new HttpListener();
        readonly string url;
        readonly List<Received> received = new List<Received>();

        public HttpClientExtensionTests()
        {
            var container = new SimpleContainer();
            container.Register<INavigationService>(navigation);
            Resolver.SetResolver(container.GetResolver());

            // Binding to port 0 lets the OS pick a free port. It is released and handed to
            // HttpListener.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            // HttpListener requires a prefix that ends with "/".
            url = "http://127.0.0.1:" + port + "/api/";
            listener.Prefixes.Add(url);
            listener.Start();
        }

        public void Dispose()
        {
            listener.Close();
        }

        /// <summary>Answers the next request with the status and new_token header given.</summary>
        async Task Answer(HttpStatusCode status, string newToken)
        {
            // Serves exactly one request per call, and records it before answering.
            var context = await listener.GetContextAsync();
            using (var reader = new StreamReader(context.Request.InputStream))
            {
                received.Add(new Received
                {
                    Method = context.Request.HttpMethod,
                    Authorization = context.Request.Headers["Authorization"],
                    Language = context.Request.Headers["CurrentLanguage"],
                    Body = reader.ReadToEnd()
                });
            }
            // The new_token header is added only when given, so a null answer has no header.
            if (newToken != null)
                context.Response.Headers.Add("new_token", newToken);
            context.Response.StatusCode = (int)status;
            using (var writer = new StreamWriter(context.Response.OutputStream))
                writer.Write("{\"ok\":true}");
        }

        [Fact]
        public async Task GetSendsTokenAndLanguageTakesNewTokenAndRedirectsOn401()
        {
            HttpClientExtension.Token = "first-token";
            var client = HttpClientExtension.HttpClientInstance;

            // Only the part before the comma, "second-token", is taken as the new token.
            var served = Answer(HttpStatusCode.OK, "second-token,extra");
            var response = await client.SendAsyncWithToken(url + "lots", HttpMethod.Get, null, "EN");
            await served;
            Assert.Equal(HttpStatusCode.OK, response.StatusCode);
            Assert.Equal("{\"ok\":true}", await response.Content.ReadAsStringAsync());
            // The request carried the token set before the call, and the new one replaced it only
            // afterwards.
            Assert.Equal("Bearer first-token", received[0].Authorization);
            Assert.Equal("EN", received[0].Language);
            Assert.Equal("second-token", HttpClientExtension.Token);
            Assert.Empty(navigation.Redirects);

            // A new_token of five characters or fewer keeps the current token.
            served = Answer(HttpStatusCode.OK, "short");
            await client.SendAsyncWithToken(url + "lots", HttpMethod.Get);
            await served;
            Assert.Equal("Bearer second-token", received[1].Authorization);
            // With no language argument the CurrentLanguage header is not sent.
            Assert.Null(received[1].Language);
            Assert.Equal("second-token", HttpClientExtension.Token);

            served = Answer(HttpStatusCode.Unauthorized, null);
            response = await client.SendAsyncWithToken(url + "lots", HttpMethod.Get, null, "TH");
            await served;
            Assert.Equal(HttpStatusCode.Unauthorized, response.StatusCode);
            // A 401 is still returned to the caller, and it redirects to login once with true.
            Assert.Equal(new[] { true }, navigation.Redirects);
        }

        [Fact]
        public async Task PostSendsJsonWithTokenAndTakesNewToken()
        {
            HttpClientExtension.Token = "post-token";

            var served = Answer(HttpStatusCode.OK, "rotated-token");
            var response = await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(url + "bid", HttpMethod.Post, new { LotNo = "A12", Price = 1500 }, "EN");
            await served;

            Assert.Equal(HttpStatusCode.OK, response.StatusCode);
            Assert.Equal("POST", received[0].Method);
            Assert.Equal("Bearer post-token", received[0].Authorization);
            Assert.Equal("EN", received[0].Language);
            // The object is sent as JSON with its property names and value types kept: the string
            // stays quoted, the number does not.
            Assert.Equal("{\"LotNo\":\"A12\",\"Price\":1500}", received[0].Body);
            Assert.Equal("rotated-token", HttpClientExtension.Token);
        }

        [Fact]
        public async Task ARequestThatReachesNoServerFails()
        {
            // With the listener closed nothing answers at the URL.
            listener.Close();

            // The call returns a response that is not a success, for both GET and POST, and does
            // not throw.
            Assert.False((await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(url + "lots", HttpMethod.Get)).IsSuccessStatusCode);
            Assert.False((await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(url + "bid", HttpMethod.Post, new { LotNo = "A12" })).IsSuccessStatusCode);
        }
    }
}
