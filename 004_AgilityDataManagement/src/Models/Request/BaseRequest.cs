/*
 * Describes one HTTP request as plain data: base URL, relative URL, body text, content type,
 * headers, method name and timeout. Multipart parts are kept as MultiPartBackup entries with
 * string content, so the whole object can be serialized. MultiPartContent rebuilds a fresh
 * MultipartFormDataContent from those entries each time it is read.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;

namespace AgilityDataManagement.Models.Request
{
    public class BaseRequest
    {
        private string _baseUrl, _url, _data, _contentType, _method;
        private Dictionary<string, string> _headers;
        private int _timeout;
        private List<MultiPartBackup> _multiPartBackup;

        public BaseRequest(string baseUrl, string url, string data, string contentType,
            Dictionary<string, string> headers,
            string method, int timeout, List<MultiPartBackup> multiPartContent = null)
        {
            BaseUrl = baseUrl;
            Url = url;
            Data = data;
            ContentType = contentType;
            Headers = headers;
            Method = method;
            Timeout = timeout;

            // Defaults to null. MultiPartContent may only be read once this list is non-null,
            // because its loop enumerates it directly.
            MultiPartBackup = multiPartContent;
        }

        public string BaseUrl
        {
            get => _baseUrl;
            set => _baseUrl = value;
        }

        public string Url
        {
            get => _url;
            set => _url = value;
        }

        public string Data
        {
            get => _data;
            set => _data = value;
        }

        public string ContentType
        {
            get => _contentType;
            set => _contentType = value;
        }

        public Dictionary<string, string> Headers
        {
            get => _headers;
            set => _headers = value;
        }

        public string Method
        {
            get => _method;
            set => _method = value;
        }

        public int Timeout
        {
            get => _timeout;
            set => _timeout = value;
        }

        /// <summary>
        /// MultiPartContent does not serialize when serializing this object
        /// </summary>
        [Newtonsoft.Json.JsonIgnore]
        public MultipartFormDataContent MultiPartContent
        {
            // Each read creates a new content object, so the caller owns every returned instance.
            // Parts are added in list order.
            get
            {
                MultipartFormDataContent multipartContent = new MultipartFormDataContent();
                foreach (var backup in MultiPartBackup)
                {
                    switch (backup.Type)
                    {
                        case MultiPartBackupType.String:
                            // String parts are sent as text content under ParameterName, with no
                            // file name.
                            multipartContent.Add(new StringContent(backup.Content), backup.ParameterName);
                            break;
                        case MultiPartBackupType.ByteArrayContent:
                            // Content holds Base64 text here. It is decoded back to bytes and sent
                            // as a file part named FileName, and invalid Base64 makes
                            // Convert.FromBase64String throw a FormatException.
                            multipartContent.Add(new ByteArrayContent(Convert.FromBase64String(backup.Content)),
                                backup.ParameterName, backup.FileName);
                            break;
                        default:
                            // Any other Type value stops the build with an exception instead of
                            // silently dropping the part.
                            throw new ArgumentOutOfRangeException();
                    }
                }

                return multipartContent;
            }
        }

        public List<MultiPartBackup> MultiPartBackup
        {
            get => _multiPartBackup;
            set => _multiPartBackup = value;
        }
    }
}
