/*
 * Pairs an export column's header text with the name of the row property it reads. The constructor
 * rejects a null, empty or whitespace value for either, so both exporters can use them without
 * further checks.
 */
using System;

namespace PELTENOR.Shared.Export
{
    public sealed class ExportColumnDefinition
    {
        public ExportColumnDefinition(string header, string propertyName)
        {
            if (string.IsNullOrWhiteSpace(header))
                throw new ArgumentException("Header is required.", nameof(header));

            if (string.IsNullOrWhiteSpace(propertyName))
                throw new ArgumentException("Property name is required.", nameof(propertyName));

            Header = header;
            PropertyName = propertyName;
        }

        public string Header { get; }

        public string PropertyName { get; }
    }
}
