// Stand-in for ModernHttpClient (not served): the platform's native HTTP handler. This one hands each
// request on to .NET's HttpClientHandler, and with DisableCaching asks every cache on the way not to
// answer from a stored copy.
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;

namespace ModernHttpClient
{
    public class NativeMessageHandler : HttpClientHandler
    {
        public bool DisableCaching { get; set; }

        protected override Task<HttpResponseMessage> SendAsync(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            if (DisableCaching)
                request.Headers.CacheControl = new CacheControlHeaderValue { NoCache = true, NoStore = true };
            return base.SendAsync(request, cancellationToken);
        }
    }
}
