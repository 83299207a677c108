using Valrefen.Core.Drawing;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using SixLabors.ImageSharp;
using SixLabors.ImageSharp.PixelFormats;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Xml;
using SysEncoding = System.Text.Encoding;

namespace Valrefen.Core.Serialization
{
    /// <summary>
    /// An object for serializing a specific type to and from XML or JSON.
    /// </summary>
    /// <typeparam name="T">The type to be serialized.</typeparam>
    public class ValrefenDataContractSerializer<T>
    {
        /// <summary>
        /// Gets or sets the serialization mode.
        /// </summary>
        /// <value>The serialization mode.</value>
        public Mode SerializationMode { get; set; } = Mode.DataContractSerializerXml;

        /// <summary>
        /// Gets or sets the mode used for deserialization.
        /// </summary>
        /// <value>The deserialization mode.</value>
        /// <remarks>If set to Automatic, the content is analyzed to determine the appropriate deserialization mode.</remarks>
        public Mode DeserializationMode { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether exceptions should be propagated.
        /// </summary>
        /// <value><c>true</c> if exceptions should be propagated; otherwise, <c>false</c>.</value>
        public bool PropagateExceptions { get; set; }

        /// <summary>
        /// Gets or sets the exception mode used during deserialization.
        /// </summary>
        /// <value>The exception mode.</value>
        public ExceptionMode DeserializationExceptionMode { get; set; } = ExceptionMode.All;

        /// <summary>
        /// Gets or sets a value indicating whether the XML declaration is included.
        /// </summary>
        /// <value><c>true</c> to include the XML declaration; otherwise, <c>false</c>.</value>
        /// <remarks>Only applies to XML serialization.</remarks>
        public bool IncludeXmlDeclaration { get; set; }

        /// <summary>
        /// Gets or sets the list of known types.
        /// </summary>
        /// <value>The known types.</value>
        public List<Type> KnownTypes { get; set; } = [];

        /// <summary>
        /// Gets or sets a value indicating whether to use a serialization object wrapper.
        /// If enabled, data contract information such as a version can be retained.
        /// </summary>
        /// <value><c>true</c> to use a serialization object wrapper; otherwise, <c>false</c>.</value>
        public bool UseSerializationObjectWrapper { get; set; } = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="ValrefenDataContractSerializer{T}"/> class.
        /// </summary>
        public ValrefenDataContractSerializer() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ValrefenDataContractSerializer{T}"/> class.
        /// </summary>
        /// <param name="knownTypes">The known types.</param>
        public ValrefenDataContractSerializer(List<Type> knownTypes)
        {
            KnownTypes = knownTypes;
        }

        /// <summary>
        /// Saves the file.
        /// </summary>
        /// <param name="dataVersion">The data version.</param>
        /// <param name="dataObject">The data object.</param>
        /// <param name="filepath">The filepath.</param>
        /// <param name="valrefenEncryption">The optional <see cref="ValrefenEncryption"/> object. If provided, the file contents will be encrypted.</param>
        /// <returns></returns>
        public bool SaveFile(Version dataVersion, T dataObject, string filepath, ValrefenEncryption? valrefenEncryption = null)
        {
            try
            {
                var contents = Serialize(dataVersion, dataObject, formatOutput: true);
                if (contents is null)
                {
                    throw new Exception("File contents are empty.");
                }
                if (valrefenEncryption is not null)
                {
                    valrefenEncryption.EncryptToFile(filepath, contents);
                }
                else
                {
                    File.WriteAllText(filepath, contents);
                }
                return true;
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log(ExceptionMode.LogAndReport, "Serializer could not save {0}:{1}{2}", typeof(T).Name, Environment.NewLine, filepath);
            }
            return false;
        }

        /// <summary>
        /// Serializes the data object, producing a string result.
        /// </summary>
        /// <param name="dataVersion">The data version. Can be left null.</param>
        /// <param name="dataObject">The data object.</param>
        /// <param name="formatOutput">if set to <c>true</c> format the serialization output (XML or JSON).</param>
        public string Serialize(Version dataVersion, T dataObject, bool formatOutput = false)
        {
            switch (SerializationMode)
            {
                case Mode.DataContractSerializerXml:
                    return SerializeXmlDataContractSerializer(dataVersion, dataObject, formatOutput);
                case Mode.DataContractSerializerJson:
                    return SerializeJsonDataContractSerializer(dataVersion, dataObject, formatOutput);
                case Mode.JsonDotNetXml:
                    return SerializeXmlJsonDotNet(dataVersion, dataObject, formatOutput);
                case Mode.JsonDotNetJson:
                    return SerializeJsonJsonDotNet(dataVersion, dataObject, formatOutput);
                case Mode.Automatic:
                default:
                    return SerializeXmlDataContractSerializer(dataVersion, dataObject, formatOutput);
            }
        }

        /// <summary>
        /// Loads a file and returns a <see cref="ValrefenDataContractSerializationObject{T}"/> containing the deserialized data of type <see cref="T"/>.
        /// </summary>
        /// <param name="filepath">The filepath.</param>
        /// <param name="valrefenEncryption">The optional <see cref="ValrefenEncryption"/> object. If provided, the file is expected to be encrypted by an encryption object built from the same key (and IV, where one is given).</param>
        /// <returns>The deserialized data.</returns>
        public ValrefenDataContractSerializationObject<T>? LoadFile(string filepath, ValrefenEncryption? valrefenEncryption = null)
        {
            try
            {
                filepath = ValidateFilePath(filepath);

                if (File.Exists(filepath))
                {
                    string? fileContent = valrefenEncryption is null ? File.ReadAllText(filepath) : valrefenEncryption.DecryptFromFile(filepath);
                    var result = Deserialize(fileContent);
                    return result;
                }
                else
                {
                    return new();
                }
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Serializer could not load {0}:{1}{2}", typeof(T).Name, Environment.NewLine, filepath);
                return null;
            }
        }

        /// <summary>
        /// Deserializes a string result, returning the deserialized object.
        /// </summary>
        /// <param name="contents">The contents.</param>
        public ValrefenDataContractSerializationObject<T>? Deserialize(string contents)
        {
            try
            {
                switch (DeserializationMode)
                {
                    case Mode.DataContractSerializerXml:
                        return DeserializeXmlDataContractSerializer(contents);
                    case Mode.DataContractSerializerJson:
                        return DeserializeJsonDataContractSerializer(contents);
                    case Mode.JsonDotNetXml:
                        return DeserializeXmlJsonDotNet(contents);
                    case Mode.JsonDotNetJson:
                        return DeserializeJsonJsonDotNet(contents);
                    case Mode.JsonDotNetJsonNew:
                        return DeserializeJsonJsonDotNet2(contents);
                    case Mode.Automatic:
                    default:
                        switch (contents.FirstNonWhiteSpaceAndNonControlCharacter())
                        {
                            case "<":
                                return DeserializeXmlDataContractSerializer(contents);
                            case "{": //or square bracket
                            case "[":
                                return DeserializeJsonJsonDotNet(contents);
                            default:
                                throw new InvalidDataException("Could not deserialize because content was not valid XML or JSON.");
                        }
                }
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not deserialize {0}.", typeof(T).Name);
                return null;
            }
        }

        /// <summary>
        /// Serializes the data object to XML format using the classic DataContractSerializer and returns the result as a string.
        /// </summary>
        /// <param name="dataVersion">The data version.</param>
        /// <param name="dataObject">The data object.</param>
        /// <param name="formatOutput">if set to <c>true</c> [format output].</param>
        private string? SerializeXmlDataContractSerializer(Version dataVersion, T dataObject, bool formatOutput = false)
        {
            try
            {
                using StringWriter stringWriter = new();
                var settings = new XmlWriterSettings()
                {
                    Indent = formatOutput,
                    OmitXmlDeclaration = !IncludeXmlDeclaration
                };
                using XmlWriter xmlWriter = XmlWriter.Create(stringWriter, settings);

                object objectToSerialize;
                DataContractSerializer serializer;

                if (UseSerializationObjectWrapper)
                {
                    objectToSerialize = new ValrefenDataContractSerializationObject<T>(dataVersion, dataObject);
                    serializer = new DataContractSerializer(typeof(ValrefenDataContractSerializationObject<T>), KnownTypes);
                }
                else
                {
                    objectToSerialize = dataObject!;
                    serializer = new DataContractSerializer(typeof(T), KnownTypes);
                }
                serializer.WriteObject(xmlWriter, objectToSerialize);
                xmlWriter.Flush();
                return stringWriter.ToString();
            }
            catch (ArgumentException)
            {
                PropagateExceptions = true;
                throw;
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not serialize {0}.", typeof(T).Name);
            }
            return null;
        }

        /// <summary>
        /// Deserialize for XML using the classic DataContractSerializer, returning a <see cref="ValrefenDataContractSerializationObject{T}"/> containing the deserialized data of type <see cref="T"/>.
        /// </summary>
        /// <param name="contents">The contents.</param>
        /// <returns></returns>
        /// <remarks>For example, this should fail if the content is JSON.</remarks>
        private ValrefenDataContractSerializationObject<T>? DeserializeXmlDataContractSerializer(string contents)
        {
            try
            {
                using var reader = XmlReader.Create(new StringReader(contents));
                var dcs = new DataContractSerializer(UseSerializationObjectWrapper ? typeof(ValrefenDataContractSerializationObject<T>) : typeof(T), KnownTypes);

                if (UseSerializationObjectWrapper)
                {
                    return (ValrefenDataContractSerializationObject<T>)dcs.ReadObject(reader)!;
                }
                else
                {
                    var wrapperlessContent = (T)dcs.ReadObject(reader)!;
                    return new ValrefenDataContractSerializationObject<T>(new Version(), wrapperlessContent);
                }
            }
            catch (SerializationException exception)
            {
                if (PropagateExceptions) throw;
                exception.Log(DeserializationExceptionMode, "Could not deserialize {0}.", typeof(T).Name);
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not deserialize {0}.", typeof(T).Name);
            }
            return null;
        }

        /// <summary>
        /// Serializites the data object to JSON format using the classic DataContractJsonSerializer and returns the result as a string.
        /// </summary>
        /// <param name="dataVersion">The data version.</param>
        /// <param name="dataObject">The data object.</param>
        /// <param name="formatOutput">if set to <c>true</c> [format output].</param>
        private string? SerializeJsonDataContractSerializer(Version dataVersion, T dataObject, bool formatOutput = false)
        {
            try
            {
                using var ms = new MemoryStream();
                var settings = CreateDataContractJsonSerializerSettings();

                object objectToSerialize;
                DataContractJsonSerializer serializer;

                if (UseSerializationObjectWrapper)
                {
                    objectToSerialize = new ValrefenDataContractSerializationObject<T>(dataVersion, dataObject);
                    serializer = new DataContractJsonSerializer(typeof(ValrefenDataContractSerializationObject<T>), settings);
                }
                else
                {
                    objectToSerialize = dataObject!;
                    serializer = new DataContractJsonSerializer(typeof(T), settings);
                }
                serializer.WriteObject(ms, objectToSerialize);
                var contents = SysEncoding.Default.GetString(ms.ToArray());
                
                if (formatOutput)
                {
                    contents = JToken.Parse(contents).ToString();
                }

                return contents;
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not serialize {0}.", typeof(T).Name);
            }
            return null;
        }

        /// <summary>
        /// Deserialize for JSON using the classic DataContractJsonSerializer, returning a <see cref="ValrefenDataContractSerializationObject{T}"/> containing the deserialized data of type <see cref="T"/>.
        /// </summary>
        /// <param name="contents">The JSON contents.</param>
        /// <returns></returns>
        private ValrefenDataContractSerializationObject<T>? DeserializeJsonDataContractSerializer(string contents)
        {
            try
            {
                using var ms = new MemoryStream(SysEncoding.Unicode.GetBytes(contents));
                var settings = CreateDataContractJsonSerializerSettings();
                var serializer = new DataContractJsonSerializer(UseSerializationObjectWrapper ? typeof(ValrefenDataContractSerializationObject<T>) : typeof(T), settings);
                
                if (UseSerializationObjectWrapper)
                {
                    return (ValrefenDataContractSerializationObject<T>)serializer.ReadObject(ms)!;
                }
                else
                {
                    var wrapperlessContent = (T)serializer.ReadObject(ms)!;
                    return new ValrefenDataContractSerializationObject<T>(new Version(), wrapperlessContent);
                }
            }
            catch (SerializationException exception)
            {
                if (PropagateExceptions) throw;
                exception.Log(DeserializationExceptionMode, "Could not deserialize {0}.", typeof(T).Name);
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not deserialize {0}.", typeof(T).Name);
            }
            return null;
        }

        // JSON.NET version

        /// <summary>
        /// Serializites the data object to XML format, first serializing it to JSON via JSON.NET and then converting the JSON data to XML via JSON.NET, and returns the result as a string.
        /// </summary>
        /// <param name="dataVersion">The data version.</param>
        /// <param name="dataObject">The data object.</param>
        /// <param name="formatOutput">if set to <c>true</c> [format output].</param>
        private string? SerializeXmlJsonDotNet(Version dataVersion, T dataObject, bool formatOutput = false)
        {
            try
            {
                var xmlDocument = JsonConvert.DeserializeXmlNode(SerializeJsonJsonDotNet(dataVersion, dataObject, formatOutput)!, XmlConvert.EncodeLocalName($"ValrefenDataContractSerializationObject_Of_{typeof(T)}"));
                using StringWriter stringWriter = new();
                var settings = new XmlWriterSettings()
                {
                    Indent = formatOutput,
                    OmitXmlDeclaration = !IncludeXmlDeclaration
                };
                using XmlWriter xmlWriter = XmlWriter.Create(stringWriter, settings);
                xmlDocument!.WriteTo(xmlWriter);
                xmlWriter.Flush();
                return stringWriter.GetStringBuilder().ToString();
            }
            catch (ArgumentException)
            {
                PropagateExceptions = true;
                throw;
            }
        }

        /// <summary>
        /// Deserialize for XML using JSON.NET to convert to JSON first, returning a <see cref="ValrefenDataContractSerializationObject{T}"/> containing the deserialized data of type <see cref="T"/>.
        /// </summary>
        /// <param name="contents">The XML contents.</param>
        /// <returns></returns>
        /// <remarks>For example, this should fail if the content is JSON.</remarks>
        private ValrefenDataContractSerializationObject<T>? DeserializeXmlJsonDotNet(string contents)
        {
            XmlDocument content = new XmlDocument();
            content.LoadXml(contents);
            string json = JsonConvert.SerializeXmlNode(content, Newtonsoft.Json.Formatting.Indented, omitRootObject: true);
            return DeserializeJsonJsonDotNet(json);
        }

        /// <summary>
        /// Serializites the data object to JSON format using JSON.NET and returns the result as a string.
        /// </summary>
        /// <param name="dataVersion">The data version.</param>
        /// <param name="dataObject">The data object.</param>
        /// <param name="formatOutput">if set to <c>true</c> [format output].</param>
        private string? SerializeJsonJsonDotNet(Version dataVersion, T dataObject, bool formatOutput = false)
        {
            try
            {
                var settings = CreateJsonDotNetSerializerSettings();
                if (formatOutput)
                {
                    settings.Formatting = Newtonsoft.Json.Formatting.Indented;
                }
                settings.NullValueHandling = NullValueHandling.Ignore;

                object objectToSerialize;
                if (UseSerializationObjectWrapper)
                {
                    objectToSerialize = new ValrefenDataContractSerializationObject<T>(dataVersion, dataObject);
                }
                else
                {
                    objectToSerialize = dataObject!;
                }

                var contents = JsonConvert.SerializeObject(objectToSerialize, settings);

                return contents;
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not serialize {0}.", typeof(T).Name);
            }
            return null;
        }

        /// <summary>
        /// Deserialize for JSON using JSON.NET, returning a <see cref="ValrefenDataContractSerializationObject{T}"/> containing the deserialized data of type <see cref="T"/>.
        /// </summary>
        /// <param name="contents">The JSON contents.</param>
        /// <returns></returns>
        private ValrefenDataContractSerializationObject<T>? DeserializeJsonJsonDotNet(string contents)
        {
            try
            {
                var settings = CreateJsonDotNetSerializerSettings();
                
                if (UseSerializationObjectWrapper)
                {
                    return JsonConvert.DeserializeObject<ValrefenDataContractSerializationObject<T>>(contents, settings)!;
                }
                else
                {
                    var wrapperlessContent = JsonConvert.DeserializeObject<T>(contents, settings)!;
                    return new ValrefenDataContractSerializationObject<T>(new Version(), wrapperlessContent);
                }
            }
            catch (SerializationException exception)
            {
                if (PropagateExceptions) throw;
                exception.Log(DeserializationExceptionMode, "Could not deserialize {0}.", typeof(T).Name);
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not deserialize {0}.", typeof(T).Name);
            }
            return null;
        }

        /// <summary>
        /// Deserialize for JSON using JSON.NET, returning a <see cref="ValrefenDataContractSerializationObject{T}"/> containing the deserialized data of type <see cref="T"/>.
        /// </summary>
        /// <param name="contents">The JSON contents.</param>
        /// <returns></returns>
        private ValrefenDataContractSerializationObject<T>? DeserializeJsonJsonDotNet2(string contents)
        {
            try
            {
                var settings = CreateJsonDotNetSerializerSettingsNew();
                
                if (UseSerializationObjectWrapper)
                {
                    return JsonConvert.DeserializeObject<ValrefenDataContractSerializationObject<T>>(contents, settings)!;
                }
                else
                {
                    var wrapperlessContent = JsonConvert.DeserializeObject<T>(contents, settings)!;
                    return new ValrefenDataContractSerializationObject<T>(new Version(), wrapperlessContent);
                }
            }
            catch (SerializationException exception)
            {
                if (PropagateExceptions) throw;
                exception.Log(DeserializationExceptionMode, "Could not deserialize {0}.", typeof(T).Name);
            }
            catch (Exception exception)
            {
                if (PropagateExceptions) throw;
                exception.Log("Could not deserialize {0}.", typeof(T).Name);
            }
            return null;
        }

        // SERIALIZER OPTIONS

        private DataContractJsonSerializerSettings CreateDataContractJsonSerializerSettings()
        {
            var settings = new DataContractJsonSerializerSettings()
            {
                DateTimeFormat = new DateTimeFormat("u")
            };

            var knownTypes = KnownTypes.ToList();
            knownTypes.Add(typeof(DateTime));
            settings.KnownTypes = knownTypes;

            return settings;
        }

        private static JsonSerializerSettings CreateJsonDotNetSerializerSettings()
        {
            var settings = new JsonSerializerSettings()
            {
                Converters =
                {
                    new StringEnumConverter(),
                    new VersionConverter(),
                    new BitmapJsonConverter()
                },

                TypeNameHandling = TypeNameHandling.Auto,
                SerializationBinder = OwnTypesBinder.Instance,
                ObjectCreationHandling = ObjectCreationHandling.Replace,
            };
            return settings;
        }

        private static JsonSerializerSettings CreateJsonDotNetSerializerSettingsNew()
        {
            var settings = new JsonSerializerSettings()
            {
                Converters =
                {
                    new StringEnumConverter(),
                    new VersionConverter(),
                    new BitmapJsonConverter()
                },

                TypeNameHandling = TypeNameHandling.Auto,
                SerializationBinder = OwnTypesBinder.Instance,
                ObjectCreationHandling = ObjectCreationHandling.Replace,

                ReferenceLoopHandling = ReferenceLoopHandling.Ignore,
                PreserveReferencesHandling = PreserveReferencesHandling.Objects,
                MaxDepth = 64,
            };
            return settings;
        }

        // FILE OPERATION HELPER

        private static string ValidateFilePath(string filepath)
        {
            return File.Exists(filepath) ? filepath : GetAlternativeFilepath(filepath);
        }

        private static string GetAlternativeFilepath(string filepath)
        {
            var ext = Path.GetExtension(filepath);

            return ext switch
            {
                ".xml" => Path.ChangeExtension(filepath, ".json"),
                ".json" => Path.ChangeExtension(filepath, ".xml"),
                _ => filepath
            };
        }

        /// <summary>
        /// Lets the type names in JSON content name only the program's own types (of the Valrefen,
        /// ElumTools and QuavoTia assemblies), basic and collection types of the framework, and
        /// arrays and generic types made of these, so content cannot have any other type created.
        /// </summary>
        private sealed class OwnTypesBinder : Newtonsoft.Json.Serialization.DefaultSerializationBinder
        {
            public static readonly OwnTypesBinder Instance = new();

            public override Type BindToType(string? assemblyName, string typeName)
            {
                var type = base.BindToType(assemblyName, typeName);
                return IsOwnType(type) ? type : throw new JsonSerializationException($"Type {typeName} is not allowed in the content.");
            }

            private static bool IsOwnType(Type type)
            {
                if (type.HasElementType)
                {
                    return IsOwnType(type.GetElementType()!);
                }
                if (type.IsGenericType && !type.IsGenericTypeDefinition)
                {
                    return IsOwnType(type.GetGenericTypeDefinition()) && type.GetGenericArguments().All(IsOwnType);
                }
                var assemblyName = type.Assembly.GetName().Name;
                return assemblyName.StartsWith("Valrefen.") || assemblyName.StartsWith("ElumTools") || assemblyName.StartsWith("QuavoTia")
                    || type.IsPrimitive || type == typeof(string) || type == typeof(object)
                    || type.Namespace is "System.Collections.Generic" or "System.Collections.Immutable" or "System.Collections.ObjectModel";
            }
        }
    }
}
