/*
 * Stores one configuration type as an XML file through XmlSerializer. Read returns the type's
 * default when the file is missing, and Write creates any missing folders and overwrites the file.
 */
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class ConfigSerializer<T> : IConfigSerializer<T>
	{
		private readonly XmlSerializer _serializer;

		public ConfigSerializer()
		{
			// The serializer is built once per instance and reused for every read and write.
			_serializer = new XmlSerializer(typeof (T));
		}

		public T Read(string filePath)
		{
			if (File.Exists(filePath))
			{
				using (var stream = File.OpenRead(filePath))
				using (var reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
				{
					var config = (T)_serializer.Deserialize(reader);
					stream.Close();
					return config;
				}
			}
			// Null for reference types, which callers treat as "no file" and replace with
			// defaults.
			return default(T);
		}

		public void Write(string filePath, T config)
		{
			var directoryPath = Path.GetDirectoryName(filePath);
			// Creates the folder tree on first save, when the application data folder for the
			// product may not exist yet.
			if (directoryPath != null && !Directory.Exists(directoryPath))
			{
				Directory.CreateDirectory(directoryPath);
			}

			// FileMode.Create truncates an existing file, so the whole content is replaced.
			using (var stream = new FileStream(filePath, FileMode.Create, FileAccess.Write))
			{
				var ns = new XmlSerializerNamespaces();
				//Add an empty namespace and empty value
				ns.Add(string.Empty, string.Empty);
				_serializer.Serialize(stream, config, ns);
				stream.Close();
			}
		}
	}

	internal class CustomXmlTextWriter : XmlTextWriter
	{
		public CustomXmlTextWriter(Stream stream, Encoding encoding) : base(stream, encoding)
		{
			Formatting = Formatting.Indented;
		}

		public override void WriteEndElement()
		{
			base.WriteFullEndElement();
		}
	}
}
