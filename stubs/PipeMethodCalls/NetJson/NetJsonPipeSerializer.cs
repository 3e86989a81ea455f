// Stand-in for the PipeMethodCalls.NetJson library: JSON serializer of the pipe messages (written on
// Newtonsoft.Json).
using System;
using System.Text;
using Newtonsoft.Json;

namespace PipeMethodCalls.NetJson
{
    public class NetJsonPipeSerializer : IPipeSerializer
    {
        public byte[] Serialize(object o)
        {
            return Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(o));
        }

        public object Deserialize(byte[] data, Type type)
        {
            return JsonConvert.DeserializeObject(Encoding.UTF8.GetString(data), type);
        }
    }
}
