using System.Net;

/// <summary>
/// Built-in extension to get byte from url of image
/// </summary>
public static class LoadByteFromURL
{
	/// <summary>
	/// Gets the byte URL.
	/// </summary>
	/// <returns>The byte URL.</returns>
	/// <param name="url">URL.</param>
	public static byte[] GetByteFromURL(this string url)
	{
		// Downloads the whole response into memory synchronously, blocking the calling thread.
		WebClient client = new WebClient();
		return client.DownloadData(url);
	}
}
