// Stand-in for the TusClient library (a client of the tus 1.0.0 resumable upload protocol), not the
// real thing. It holds only what the callers use: Create, Upload and the Uploading event.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace TusClient
{
    public delegate void UploadingEvent(int bytesTransferred, int bytesTotal);

    public class TusClient
    {
        private const string TusVersion = "1.0.0";
        private const int ChunkSize = 1024 * 1024;

        /// <summary>Raised after each uploaded chunk with the bytes stored so far and the file size.</summary>
        public event UploadingEvent Uploading;

        /// <summary>
        /// Asks the server at url (the tus creation endpoint) for a new upload of the file's size and
        /// returns the absolute address of that upload. The file name always goes into the metadata.
        /// </summary>
        public string Create(string url, FileInfo file, Dictionary<string, string> metadata = null)
        {
            var meta = metadata == null ? new Dictionary<string, string>() : new Dictionary<string, string>(metadata);
            if (!meta.ContainsKey("filename")) meta["filename"] = file.Name;

            var request = NewRequest(url, "POST");
            request.Headers.Add("Upload-Length", file.Length.ToString());
            request.Headers.Add("Upload-Metadata", string.Join(",", meta.Select(m => m.Key + " " + Convert.ToBase64String(Encoding.UTF8.GetBytes(m.Value ?? "")))));
            request.ContentLength = 0;
            using (var response = (HttpWebResponse)request.GetResponse())
            {
                if (response.StatusCode != HttpStatusCode.Created)
                    throw new WebException("Upload not created: " + (int)response.StatusCode);
                var location = response.Headers["Location"];
                if (string.IsNullOrEmpty(location)) throw new WebException("Upload created without a Location.");
                return new Uri(new Uri(url), location).ToString();
            }
        }

        /// <summary>
        /// Sends the file to the upload at url, starting from the offset the server already holds, so
        /// an interrupted upload continues where it stopped.
        /// </summary>
        public void Upload(string url, FileInfo file)
        {
            long offset = GetOffset(url);
            long total = file.Length;
            using (var stream = file.OpenRead())
            {
                var buffer = new byte[ChunkSize];
                while (offset < total)
                {
                    stream.Seek(offset, SeekOrigin.Begin);
                    int count = stream.Read(buffer, 0, (int)Math.Min(ChunkSize, total - offset));
                    var request = NewRequest(url, "PATCH");
                    request.ContentType = "application/offset+octet-stream";
                    request.Headers.Add("Upload-Offset", offset.ToString());
                    request.ContentLength = count;
                    using (var body = request.GetRequestStream()) body.Write(buffer, 0, count);
                    using (var response = (HttpWebResponse)request.GetResponse())
                    {
                        if (response.StatusCode != HttpStatusCode.NoContent)
                            throw new WebException("Upload chunk refused: " + (int)response.StatusCode);
                        offset = long.Parse(response.Headers["Upload-Offset"]);
                    }
                    Uploading?.Invoke((int)offset, (int)total);
                }
            }
        }

        private long GetOffset(string url)
        {
            var request = NewRequest(url, "HEAD");
            using (var response = (HttpWebResponse)request.GetResponse())
                return long.Parse(response.Headers["Upload-Offset"]);
        }

        private static HttpWebRequest NewRequest(string url, string method)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = method;
            request.Headers.Add("Tus-Resumable", TusVersion);
            return request;
        }
    }
}
