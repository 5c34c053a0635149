/*
 * Type tags numbered 0 to 13 in declaration order, with Unknown fixed at 1000.
 */
using System;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
	enum SupportedType
	{
		StringType,
		Int16Type,
		Int32Type,
		Int64Type,
		DoubleType,
		DateTimeType,
		ByteArrayType,
		BooleanType,
		DecimalType,
		GuidType,
		ByteType,
		SingleType,
		TimeSpan,
		IPAddress,
		Unknown = 1000
	}
}
