using System;
using System.Drawing;
using System.IO;
using System.Xml;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class XmlModelTests
	{
		private static XmlNodeWrapper Write(Action<XmlModelWriter> write)
		{
			StringWriter text = new StringWriter();
			XmlTextWriter xml = new XmlTextWriter(text);
			xml.WriteStartElement("model");
			write(new XmlModelWriter(xml));
			xml.WriteEndElement();
			xml.Flush();
			XmlDocument document = new XmlDocument();
			document.LoadXml(text.ToString());
			return new XmlNodeWrapper(document.DocumentElement);
		}

		[Fact]
		public void TypedValuesWrittenAsXmlReadBackEqual()
		{
			Guid id = Guid.NewGuid();
			DateTime when = new DateTime(2024, 5, 6, 7, 8, 9);
			XmlNodeWrapper model = Write(delegate(XmlModelWriter writer)
			{
				writer.Write("name", "Lifeline");
				writer.Write("count", 42);
				writer.Write("ratio", 2.5);
				writer.Write("visible", true);
				writer.Write("day", DayOfWeek.Friday);
				writer.Write("color", Color.Red);
				writer.Write("when", when, "yyyy-MM-ddTHH:mm:ss");
				writer.Write("data", new byte[] { 1, 2, 0xAB });
				writer.Write("id", id);
			});

			XmlModelReader reader = new XmlModelReader(new TypeRegistry());
			Assert.Equal("Lifeline", reader.String("name", model));
			Assert.Equal(42, reader.Int("count", model));
			Assert.Equal(2.5, reader.Double("ratio", model));
			Assert.True(reader.Boolean("visible", model));
			Assert.Equal(DayOfWeek.Friday, reader.Enum("day", typeof(DayOfWeek), model));
			Assert.Equal(Color.Red.ToArgb(), reader.Color("color", model).ToArgb());
			Assert.Equal(when, reader.DateTime("when", model, "yyyy-MM-ddTHH:mm:ss"));
			Assert.Equal(new byte[] { 1, 2, 0xAB }, reader.BinHex("data", model));
			Assert.Equal(id, reader.Guid("id", model));
		}

		[Fact]
		public void BadValuesMissingElementsAndUnknownTypesRaiseNodePathExceptionsWithThePath()
		{
			XmlNodeWrapper model = Write(delegate(XmlModelWriter writer)
			{
				writer.Write("name", "first");
				writer.Write("name", "Lifeline");
			});
			XmlModelReader reader = new XmlModelReader(new TypeRegistry());
			XmlNodeWrapper second = new XmlNodeWrapper(model.GetNode().ChildNodes[1]);

			NodeValueException bad = Assert.Throws<NodeValueException>(() => reader.Int(second));
			Assert.Contains("model", bad.Message);
			Assert.Contains("name", bad.Message);
			Assert.IsType<FormatException>(bad.GetInnerException());

			NodePathException missing = Assert.Throws<NodePathExceptionWithNode>(() => reader.Int("count", model));
			Assert.Contains("count", missing.Message);

			Assert.Throws<UnknownTypeException>(() => reader.ExtractElement(second));
		}

		[RegisteredName("Test.Note")]
		public class Note : IModelElement
		{
			public string SerializationTypeString { get { return "Test.Note"; } }
			public void Read(IXmlReader reader, IModelNode node) { }
			public void Write(IModelWriter writer, bool containing) { }
		}

		[Fact]
		public void TypeRegistryCreatesTheTypeRegisteredUnderAKey()
		{
			TypeRegistry.RegisterAssemblyTypes(typeof(Note).Assembly, null);
			Assert.IsType<Note>(new TypeRegistry().CreateInstance("Test.Note"));
			TypeRegistry.RegisterType("Test.Other", typeof(Note));
			Assert.IsType<Note>(new TypeRegistry().CreateInstance("Test.Other"));
			Assert.Throws<ArgumentException>(() => new TypeRegistry().CreateInstance("Test.Missing"));
		}
	}
}
