// Stands in for Griffin.Net's CompositeIMessageSerializer (not served here): decodes a request body as
// x-www-form-urlencoded pairs into HttpRequest.Form; a body without '=' gives one item named after the whole body.
using System;
using System.Text;
using Griffin.Net.Protocols.Http;

namespace Griffin.Net.Protocols.Serializers
{
    public class CompositeIMessageSerializer
    {
        internal void Decode(HttpRequest request, byte[] body)
        {
            var text = Encoding.UTF8.GetString(body);
            foreach (var pair in text.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var parts = pair.Split(new[] { '=' }, 2);
                request.Form.Add(new HttpParameter(Uri.UnescapeDataString(parts[0].Replace('+', ' ')),
                    parts.Length > 1 ? Uri.UnescapeDataString(parts[1].Replace('+', ' ')) : string.Empty));
            }
        }
    }
}
