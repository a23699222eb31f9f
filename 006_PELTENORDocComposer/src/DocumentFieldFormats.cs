/*
 * Declares format styles and value kinds for document fields; alias members like General or
 * CarefulRound share their target's underlying value.
 */
using Newtonsoft.Json.Linq;
using System;

namespace PELTENOR.DocComposer
{
	public enum DocumentFieldFormatType
	{
		Decimal,
		Percentage,
		Scientific,
		SignificantFigures,
		OriginalText,
		Uppercase,
		Lowercase,
		Currency,
		Number = Decimal,
		General = Decimal
	}

	public enum DocumentFieldType
	{
		Numeric,
		Date,
		Time,
		Text,
		Number = Numeric,
		Literal = Numeric,
		CarefulRound = Numeric
	}
}
