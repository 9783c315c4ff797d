using System;
using Dalriza;
using Dalriza.Common;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class TypeCodeConverterTests
	{
		[Fact]
		public void ValuesTurnIntoTextAndBackByTheirTypeCode()
		{
			object[] values = { true, (byte)7, 'x', 12.5m, 3.25, Guid.NewGuid(), (short)-3, 1234567, 9876543210L, (sbyte)-8, 1.5f, "text", TimeSpan.FromMinutes(90), (ushort)9, 10u, 11ul, new byte[] { 1, 2, 3 } };
			foreach (object value in values)
			{
				TELNOLIXTypeCode code = TypeCodeConverter.GetTypeCode(value);
				Assert.Equal(value, TypeCodeConverter.FromText(TypeCodeConverter.ToText(value, code), code, null));
			}
			Assert.Equal(TELNOLIXTypeCode.Empty, TypeCodeConverter.GetTypeCode(null));
			Assert.Equal(DBNull.Value, TypeCodeConverter.FromText(TypeCodeConverter.ToText(DBNull.Value, TELNOLIXTypeCode.DBNull), TELNOLIXTypeCode.DBNull, null));
		}

		[Fact]
		public void AStoredObjectGoesThroughTheBinaryStoreAsBase64()
		{
			MRUListItem item = new MRUListItem("k", "v", 3);
			Assert.Equal(TELNOLIXTypeCode.Internal, TypeCodeConverter.GetTypeCode(item));
			string text = TypeCodeConverter.ToText(item, TELNOLIXTypeCode.Internal);
			Assert.NotNull(Convert.FromBase64String(text));
			MRUListItem back = (MRUListItem)TypeCodeConverter.FromText(text, TELNOLIXTypeCode.Internal, null);
			Assert.True(back.MatchesItem(item, true));
			Assert.Null(TypeCodeConverter.FromText("not base64!", TELNOLIXTypeCode.Internal, null));
		}
	}
}
