/*
 * Builds a QWDataFieldFormats that describes how a wrapped data field's value is shown, taking
 * date, time, checkbox, file-name and format settings from the field's Units string. Map returns
 * an empty formats object for a null field. For variables 1 and 2 it copies FormatString into
 * DateFormat or TimeFormat. Otherwise it runs the individual mappers only when the Units are
 * recognised as supported. Each mapper first checks the field type and writes only its own
 * properties.
 */
using System;
using System.Globalization;

namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    public class QWFieldFormatMapper
    {
        private readonly QWDataFieldWrapper _field;

        public QWFieldFormatMapper(QWDataFieldWrapper field)
        {
            _field = field;
        }

        public QWDataFieldFormats Map()
        {
            var formats = new QWDataFieldFormats();

            // A null field gives a default formats object instead of an exception, so callers
            // always get a non-null result.
            if (_field == null)
            {
                return formats;
            }

            // Special case for separate date and time fields
            if (_field.VariableNo == 1) // FEED_Date field, uses DateFormat
            {
                formats.DateFormat = _field.FormatString;
                return formats;
            }

            if (_field.VariableNo == 2) // FEED_Time field, uses TimeFormat
            {
                formats.TimeFormat = _field.FormatString;
                return formats;
            }

            if (!HasSupportedFormat())
            {
                return formats;
            }

            MapCheckBoxFormat(formats);
            MapDateFormat(formats);
            MapTimeFormat(formats);
            MapFileNameFormat(formats);
            MapFormat(formats);

            return formats;
        }

        private void MapTimeFormat(QWDataFieldFormats formats)
        {
            if (_field.Type != QWDataFieldTypes.Numeric && _field.Type != QWDataFieldTypes.Text)
            {
                return;
            }

            string timeFormat = QWDataFieldFormats.GetTimeFormat(_field.Units);

            if (string.IsNullOrEmpty(timeFormat))
            {
                return;
            }

            // A pattern that throws while formatting is replaced by this fixed pattern rather than
            // dropped, so the field still gets a time format.
            if (!IsValidDateFormat(timeFormat))
            {
                timeFormat = "HH:MM:SS";
            }

            formats.TimeFormat = timeFormat;
        }

        private void MapDateFormat(QWDataFieldFormats formats)
        {
            if (_field.Type != QWDataFieldTypes.Numeric && _field.Type != QWDataFieldTypes.Text)
            {
                return;
            }

            string dateFormat = QWDataFieldFormats.GetDateFormat(_field.Units);

            if (string.IsNullOrEmpty(dateFormat))
            {
                return;
            }

            if (!IsValidDateFormat(dateFormat))
            {
                dateFormat = "YYYY-MM-DD";
            }

            formats.DateFormat = dateFormat;
        }

        /// <summary>
        /// Tests a pattern by formatting the current time with the invariant culture; only a
        /// FormatException marks it invalid, and any other exception reaches the caller.
        /// </summary>
        private bool IsValidDateFormat(string dateFormat)
        {
            try
            {
                DateTime.Now.ToString(dateFormat, CultureInfo.InvariantCulture);
                return true;
            }
            catch (FormatException)
            {
                return false;
            }
        }

        private void MapCheckBoxFormat(QWDataFieldFormats formats)
        {
            if (_field.Type != QWDataFieldTypes.Numeric && _field.Type != QWDataFieldTypes.Text)
            {
                return;
            }

            string checkBoxFormat = QWDataFieldFormats.GetCheckBoxFormat(_field.Units);

            if (string.IsNullOrEmpty(checkBoxFormat))
            {
                return;
            }

            formats.CheckBoxFormat = checkBoxFormat;

            // For example, "Yes, No" gives "Yes" and "No". Text without a comma, such as "X",
            // keeps the defaults "1" and "0".
            string[] parts = checkBoxFormat.Split(',');
            string trueValue = parts.Length > 1 ? parts[0].Trim() : "1";
            string falseValue = parts.Length > 1 ? parts[1].Trim() : "0";

            // Numeric fields need integer values, so "Y,N" falls back to "1" and "0", while " 01,
            // 00" round-trips through int to "1" and "0".
            if (_field.Type == QWDataFieldTypes.Numeric)
            {
                trueValue = int.TryParse(trueValue, out int trueInt) ? trueInt.ToString() : "1";
                falseValue = int.TryParse(falseValue, out int falseInt) ? falseInt.ToString() : "0";
            }

            formats.CheckBoxTrueValue = trueValue;
            formats.CheckBoxFalseValue = falseValue;
        }

        private void MapFileNameFormat(QWDataFieldFormats formats)
        {
            if (_field.Type != QWDataFieldTypes.Text)
            {
                return;
            }

            // Unlike the date, time and checkbox mappers, this stores the lookup result even when
            // it is null or empty.
            formats.FileNameFormat = QWDataFieldFormats.GetFileNameFormat(_field.Units);
        }

        private void MapFormat(QWDataFieldFormats formats)
        {
            if (_field.Type != QWDataFieldTypes.Text)
            {
                return;
            }

            formats.FormatFormat = QWDataFieldFormats.GetFormatFormat(_field.Units);
        }

        private bool HasSupportedFormat()
        {
            return QWDataFieldFormats.HasSupportedFormat(_field.Units);
        }
    }
}
