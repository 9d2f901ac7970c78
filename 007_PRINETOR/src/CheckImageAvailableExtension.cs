using System;
using System.Net;

/// <summary>
/// Built-in extension to check for a valid image at url and return a different url if not present
/// </summary>
public static class CheckImageAvailableExtension
{
	/// <summary>
	/// Gets the image source or a valid default link.
	/// </summary>
	/// <returns>The image source or default.</returns>
	/// <param name="orgUrl">Org URL.</param>
	/// <param name="defaultURL">Default URL.</param>
	public static string GetImageSourceOrDefault(this String orgUrl, string defaultURL)
	{
		// Create is outside the try, so a malformed URL throws here instead of returning the
		// default.
		WebRequest req = WebRequest.Create(orgUrl);
		// HEAD returns only headers, so the content type is checked without downloading the image.
		req.Method = "HEAD";

		try
		{
			using (var resp = req.GetResponse())
			{
				if (resp.ContentType.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                    .StartsWith("image/"))
				    return orgUrl;
				return defaultURL;
			}
		}
		catch
		{
			// GetResponse throws on error statuses and network failures, so those also give the
			// default.
			return defaultURL;
		}
	}
}
