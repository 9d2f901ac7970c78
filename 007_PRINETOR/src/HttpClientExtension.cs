/*
 * Sends API requests carrying a shared bearer token and turns every outcome into an
 * HttpResponseMessage instead of an exception. POST requests are written synchronously through
 * WebRequest, as JSON or as an ampersand-joined form string, while all other methods go through
 * the HttpClient passed in. After a response arrives, a new_token header longer than five
 * characters replaces the static token, so the next call sends the renewed value. A 401 status
 * that reaches CheckRequest redirects to the login page through the navigation service resolved
 * from the XLabs container.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using ModernHttpClient;
using XLabs.Ioc;
using PRINETOR.Xamarin.Services;
using System.IO;
using Newtonsoft.Json;

/// <summary>
/// Http client extension.
/// </summary>
public static class HttpClientExtension
{
    /// <summary>
    /// Shared by every call: it is read into the Authorization header and overwritten from
    /// new_token response headers.
    /// </summary>
    static string token = "";
    public static string Token { 
        get 
        {
            return token;
        }
        set
        {
            token = value;
        }
    }

    /// <summary>
    /// Gets the http client instance.
    /// </summary>
    /// <value>The http client instance.</value>
    private static HttpClient instance;
    /// <summary>
    /// Created on first access and reused afterwards, with response caching turned off in the
    /// native handler.
    /// </summary>
    public static HttpClient HttpClientInstance
    {
        get
        {
            return instance
            ?? (instance = new HttpClient(new NativeMessageHandler() { DisableCaching = true }));
        }
    }

    /// <summary>
    /// Resolved from the XLabs container on every access rather than stored.
    /// </summary>
    static INavigationService NavigationService
    {
        get
        {
            return Resolver.Resolve<INavigationService>();
        }
    }

    static ITranslate Translate
    {
        get
        {
            return Resolver.Resolve<ITranslate>();
        }
    }

    /// <summary>
    /// Extension to inject token into all api calls
    /// </summary>
    /// <returns>The async with token.</returns>
    /// <param name="client">Client.</param>
    /// <param name="requestUri">Request URI.</param>
    /// <param name="method">Method.</param>
    public async static Task<HttpResponseMessage> SendAsyncWithToken(this HttpClient client,
                                              string requestUri, HttpMethod method, object content = null, string currentLang = null, string contentType = "application/json")
    {
        try
        {
            #region Upload file (POST METHOD & MULTIPART)
            // POST goes through WebRequest and blocks on its streams, and the client argument is
            // not used on this path.
            if (method == HttpMethod.Post)
            {
                WebRequest http_request = WebRequest.Create(requestUri);
                http_request.ContentType = contentType;
                http_request.Method = "POST";
                http_request.Headers.Add("Authorization", string.Format("Bearer {0}", token));
                http_request.Headers.Add("Accept-Encoding", "gzip");
                if (!string.IsNullOrEmpty(currentLang))
                    http_request.Headers.Add("CurrentLanguage", currentLang);
                // Only the exact string application/json selects JSON. Any other contentType sends
                // the form-encoded string, while the header keeps the value passed in.
                if(contentType == "application/json")
                {
                    using (var streamWriter = new StreamWriter(http_request.GetRequestStream(), Encoding.UTF8))
                    {
                        streamWriter.Write(JsonConvert.SerializeObject(content));
                        streamWriter.Close();
                    }
                }
                else 
                {
                    string data = GetMultipartFormData(content);
                    var data_bytes = Encoding.UTF8.GetBytes(data);
                    // The length is the UTF-8 byte count, not the character count: a Thai
                    // character such as ก takes three bytes.
                    http_request.ContentLength = data_bytes.Length;
                    using (Stream stream = http_request.GetRequestStream())
                    {
                        stream.Write(data_bytes, 0, data_bytes.Length);
                    }
                }

                try
                {
                    using (var httpResponse = (HttpWebResponse)http_request.GetResponse())
                    using (var responseStream = new StreamReader(httpResponse.GetResponseStream(), Encoding.UTF8))
                    {
                        var responseText = responseStream.ReadToEnd();
                        HttpResponseMessage http_response = new HttpResponseMessage(httpResponse.StatusCode);
                        http_response.Content = new StringContent(responseText, Encoding.UTF8);
                        // Unlike the non-POST path, the first header value is taken whole, without
                        // splitting on commas.
                        if (httpResponse.Headers["new_token"] != null)
                        {
                            var values = httpResponse.Headers.GetValues("new_token");
                            if (values != null && values.Count() > 0)
                            {
                                string nToken = values.ElementAt(0);
                                // Values of five characters or fewer are ignored, so an empty or
                                // short header keeps the current token.
                                if (!string.IsNullOrEmpty(nToken) && nToken.Length > 5)
                                {
                                    Token = nToken;
                                }
                            }
                        }

                        CheckRequest(http_response.StatusCode);

                        return http_response;
                    }
                }
                catch (WebException we)
                {
                    // HttpWebRequest raises WebException for error statuses, so those end here.
                    // The body and status are returned, but new_token is not read and CheckRequest
                    // is not called.
                    using (var exResponse = (HttpWebResponse)we.Response)
                    using (var exStream = exResponse.GetResponseStream())
                    using (var exReader = new StreamReader(exStream))
                    {
                        string errorText = exReader.ReadToEnd();
                        return new HttpResponseMessage(exResponse.StatusCode)
                        {
                            Content = new StringContent(errorText, Encoding.UTF8)
                        };
                    }
                }

            }
            #endregion

            var request = new HttpRequestMessage();
            request.RequestUri = new Uri(requestUri);
            request.Headers.Authorization = new System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", token);
            request.Headers.Add("Accept-Encoding", "gzip");
            if (!string.IsNullOrEmpty(currentLang))
                request.Headers.Add("CurrentLanguage", currentLang);
            request.Method = method;
            // ConfigureAwait(false) lets the rest, including CheckRequest and any login redirect,
            // continue off the caller's context.
            var result = await client.SendAsync(request).ConfigureAwait(false);

            #region Get token from headers
            if (result != null && result.Headers.Contains("new_token"))
            {
                IEnumerable<string> values;
                result.Headers.TryGetValues("new_token", out values);
                if (values != null && values.Count() > 0)
                {
                    string nToken = values.FirstOrDefault();
                    if (!string.IsNullOrEmpty(nToken) && nToken.Length > 5)
                    {
                        // Keeps the text before the first comma; for example "abc123,abc123"
                        // becomes "abc123".
                        var newTokenInput = nToken.Split(',');
                        if (newTokenInput.Length > 0)
                        {
                            Token = newTokenInput[0];
                        }
                        else
                        {
                            Token = nToken;
                        }
                    }
                }
            }
            #endregion

            if (result != null)
            {
                CheckRequest(result.StatusCode);
            }

            return result;
        }
        catch (WebException)
        {
            // Any exception gives a message with a non-success status and no content.
            return new HttpResponseMessage(HttpStatusCode.ServiceUnavailable);
        }
        catch (Exception ex)
        {
            // Any other failure becomes a 500 with no content; for example, a null content object
            // reaching GetMultipartFormData.
            return new HttpResponseMessage(HttpStatusCode.InternalServerError);
        }
    }

    /// <summary>
    /// Only 401 acts here, and every other status passes through untouched.
    /// </summary>
    static void CheckRequest(HttpStatusCode statusCode)
    {
        if (statusCode == HttpStatusCode.Unauthorized)
        {
            NavigationService.RedirectToLogin(true);
        }
    }

    /// <summary>
    /// Builds name=value pairs from the object's public properties in reflection order, skipping
    /// null values and percent-escaping both the name and the value.
    /// </summary>
    private static string GetMultipartFormData(object obj)
    {
        var builder = new StringBuilder();
        bool first = true;
        foreach (var property in obj.GetType().GetProperties())
        {
            if(property.GetValue(obj) != null)
            {
                // For an object with Name = "A B" and Qty = 2 this yields "Name=A%20B&Qty=2"; an
                // ampersand comes before every pair after the first one written.
                builder.AppendFormat("{0}{1}={2}", (first ? string.Empty : "&"), Uri.EscapeDataString(property.Name), Uri.EscapeDataString(property.GetValue(obj).ToString()));
                first = false;
            }
        }
            

        return builder.ToString();
    }
}
