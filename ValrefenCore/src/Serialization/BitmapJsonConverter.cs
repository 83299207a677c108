/*
 * Converts any Image to JSON as a Base64 string of PNG bytes and back. Writing encodes the image
 * to an in-memory PNG; reading decodes the string and returns a new Bitmap.
 */
using System.Drawing;
using System.Drawing.Imaging;
using Newtonsoft.Json;

namespace Valrefen.Core.Serialization
{
    /// <summary>
    /// Writes an image as a Base64 PNG string and reads it back as a bitmap.
    /// </summary>
    public class BitmapJsonConverter : JsonConverter
    {
        public override bool CanConvert(Type objectType) => typeof(Image).IsAssignableFrom(objectType);

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            using var stream = new MemoryStream();
            ((Image)value).Save(stream, ImageFormat.Png);
            writer.WriteValue(Convert.ToBase64String(stream.ToArray()));
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // A JSON null token yields null rather than an image.
            if (reader.TokenType == JsonToken.Null) return null;
            using var stream = new MemoryStream(Convert.FromBase64String((string)reader.Value));
            // Copying into a new Bitmap detaches the result from the stream disposed on return.
            return new Bitmap(Image.FromStream(stream));
        }
    }
}
