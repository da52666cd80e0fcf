// Saving and loading objects as JSON files with Json.NET (static members marked JsonProperty included).
using System.IO;
using Newtonsoft.Json;

namespace JallaTro.JsonHelper
{
    public static class SharedJsonSerializerUtility
    {
        public static void SaveToJson(string path, object obj)
        {
            File.WriteAllText(path, JsonConvert.SerializeObject(obj, Formatting.Indented));
        }

        public static T LoadFromJson<T>(string path)
        {
            return JsonConvert.DeserializeObject<T>(File.ReadAllText(path));
        }
    }
}
