/*
 * Reads the current sort and filter state of a Syncfusion SfDataGrid and turns it into the sort
 * and filter descriptors of the core audit log query. BuildSorts and BuildFilters walk the grid's
 * collections, read most values by reflection through GetProperty, and flatten them with
 * EnumerateObject. Each column name is resolved through AuditLogUiFieldMappings before a
 * descriptor is built. Filter values are then normalized: boolean columns are coerced to Equals or
 * NotEquals with True or False text, dates on fields ending in Utc are converted to UTC, and other
 * values are formatted with the invariant culture. The builder holds no state, so one instance can
 * serve any number of calls.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Reflection;
using PELTENOR.Core.Features.AuditLogs.Queries;
using Syncfusion.Data;
using Syncfusion.WinForms.DataGrid;

namespace PELTENOR.UI.WinForms.Features.AuditLogs
{
    internal sealed class AuditLogUiGridStateBuilder
    {
        /// <summary>
        /// Descriptors are appended in the order the grid lists its sort columns, so the grid's
        /// sort order is kept. Entries without a ColumnName are skipped, while a named but unmapped
        /// column throws.
        /// </summary>
        public IReadOnlyList<AuditLogSortDescriptor> BuildSorts(AuditLogView view, SfDataGrid dataGrid)
        {
            if (dataGrid is null)
                throw new ArgumentNullException(nameof(dataGrid));

            var sorts = new List<AuditLogSortDescriptor>();
            foreach (object sort in EnumerateObject(dataGrid.SortColumnDescriptions))
            {
                string uiField = GetStringProperty(sort, "ColumnName");
                if (string.IsNullOrWhiteSpace(uiField))
                {
                    continue;
                }

                string queryField = AuditLogUiFieldMappings.GetQueryFieldOrThrow(view, uiField);
                AuditLogSortDirection direction = ParseSortDirection(GetProperty(sort, "SortDirection"));

                sorts.Add(new AuditLogSortDescriptor
                {
                    Field = queryField,
                    Direction = direction
                });
            }

            return sorts;
        }

        /// <summary>
        /// Returns an empty list when the grid has no view or no filter predicates. If the
        /// predicate collection also implements IDictionary, each key is taken as the column name
        /// for its value; otherwise the column name is read from each item.
        /// </summary>
        public IReadOnlyList<AuditLogFilterDescriptor> BuildFilters(AuditLogView view, SfDataGrid dataGrid)
        {
            if (dataGrid is null)
                throw new ArgumentNullException(nameof(dataGrid));

            var filters = new List<AuditLogFilterDescriptor>();
            ObservableCollection<IFilterDefinition> filterPredicates = dataGrid.View?.FilterPredicates;
            if (filterPredicates is null)
            {
                return filters;
            }

            if (filterPredicates is IDictionary dictionary)
            {
                foreach (DictionaryEntry entry in dictionary)
                {
                    string uiField = entry.Key?.ToString();
                    AddFilterDescriptors(filters, view, uiField, entry.Value);
                }

                return filters;
            }

            // Passing null as the column name makes AddFilterDescriptors read MappingName or
            // ColumnName from each item.
            AddFilterDescriptors(filters, view, null, filterPredicates);
            return filters;
        }

        /// <summary>
        /// Recurses through items that expose a FilterPredicates property, handing the column name
        /// found at the outer level down to the nested predicates, and turns each FilterPredicate
        /// it reaches into one descriptor. Items with no usable column name, and items that are
        /// neither containers nor FilterPredicate, are skipped without error.
        /// </summary>
        private static void AddFilterDescriptors(
            ICollection<AuditLogFilterDescriptor> target,
            AuditLogView view,
            string knownColumnName,
            object source)
        {
            foreach (object item in EnumerateObject(source))
            {
                // An explicit column name wins; otherwise MappingName is tried before ColumnName.
                string columnName = knownColumnName
                    ?? GetStringProperty(item, "MappingName")
                    ?? GetStringProperty(item, "ColumnName");

                if (string.IsNullOrWhiteSpace(columnName))
                {
                    continue;
                }

                object nestedPredicates = GetProperty(item, "FilterPredicates");
                if (nestedPredicates is not null)
                {
                    AddFilterDescriptors(target, view, columnName, nestedPredicates);
                    continue;
                }

                if (item is FilterPredicate predicate)
                {
                    string queryField = AuditLogUiFieldMappings.GetQueryFieldOrThrow(view, columnName);
                    AuditLogFilterOperator filterOperator = ParseFilterOperator(predicate);
                    // The operator is normalized before the value check below, so a boolean
                    // column's operator has already been reduced to Equals or NotEquals when
                    // OperatorRequiresValue is asked.
                    filterOperator = NormalizeFilterOperator(queryField, filterOperator);

                    // A predicate with no value is dropped when its operator needs one, rather
                    // than being sent as an empty comparison.
                    if (predicate.FilterValue is null && AuditLogQueryComposer.OperatorRequiresValue(filterOperator))
                    {
                        continue;
                    }

                    target.Add(new AuditLogFilterDescriptor
                    {
                        Field = queryField,
                        Operator = filterOperator,
                        Predicate = ParsePredicateType(predicate.PredicateType),
                        Value = ConvertFilterValue(queryField, predicate.FilterValue)
                    });
                }
            }
        }

        /// <summary>
        /// Flattens exactly one level of nesting and drops nulls: a source of [[a, b], c] yields a,
        /// b, c, while [[[a]]] yields the inner list [a] as one item. Strings are treated as single
        /// values rather than character sequences, and a non-enumerable source is yielded as
        /// itself. The iterator is lazy, so nothing is read until the caller enumerates.
        /// </summary>
        private static IEnumerable<object> EnumerateObject(object source)
        {
            if (source is null)
            {
                yield break;
            }

            if (source is string text)
            {
                yield return text;
                yield break;
            }

            if (source is IEnumerable enumerable)
            {
                foreach (object item in enumerable)
                {
                    if (item is null)
                    {
                        continue;
                    }

                    if (item is not string && item is IEnumerable itemEnumerable)
                    {
                        foreach (object nestedItem in itemEnumerable)
                        {
                            if (nestedItem is not null)
                            {
                                yield return nestedItem;
                            }
                        }

                        continue;
                    }

                    yield return item;
                }

                yield break;
            }

            yield return source;
        }

        /// <summary>
        /// The boolean check comes before the type checks, so IsSuccessful values always go through
        /// NormalizeBooleanFilterValue. Dates are written in the round-trip O format after UTC
        /// normalization. Other formattable values use the invariant culture, so 1234.5 is sent as
        /// 1234.5 even under a culture that writes 1234,5.
        /// </summary>
        private static string ConvertFilterValue(string queryField, object value)
        {
            if (value is null)
            {
                return string.Empty;
            }

            if (IsBooleanQueryField(queryField))
            {
                return NormalizeBooleanFilterValue(value);
            }

            if (value is DateTime dateTime)
            {
                return NormalizeDateTimeFilterValue(dateTime, queryField)
                    .ToString("O", CultureInfo.InvariantCulture);
            }

            if (value is IFormattable formattable)
            {
                return formattable.ToString(null, CultureInfo.InvariantCulture);
            }

            return value.ToString();
        }

        /// <summary>
        /// Only the IsSuccessful field is affected: Equals and NotEquals are kept, and any other
        /// operator, including IsNull, Contains or GreaterThan, becomes Equals.
        /// </summary>
        private static AuditLogFilterOperator NormalizeFilterOperator(
            string queryField,
            AuditLogFilterOperator filterOperator)
        {
            if (!IsBooleanQueryField(queryField))
            {
                return filterOperator;
            }

            return filterOperator switch
            {
                AuditLogFilterOperator.Equals or AuditLogFilterOperator.NotEquals => filterOperator,
                _ => AuditLogFilterOperator.Equals
            };
        }

        /// <summary>
        /// Reverses the coordinator's display conversion for fields ending in Utc. Unspecified
        /// values are taken as local, so 14:00 entered in a UTC+2 zone becomes 12:00 UTC. Utc
        /// values pass through and Local values are converted. Dates on other fields are returned
        /// unchanged.
        /// </summary>
        private static DateTime NormalizeDateTimeFilterValue(DateTime value, string queryField)
        {
            if (!IsUtcQueryField(queryField))
            {
                return value;
            }

            if (value.Kind == DateTimeKind.Utc)
            {
                return value;
            }

            if (value.Kind == DateTimeKind.Unspecified)
            {
                return
                    DateTime
                        .SpecifyKind(value, DateTimeKind.Local)
                        .ToUniversalTime();
            }

            return value.ToUniversalTime();
        }

        /// <summary>
        /// Matches CreatedAtUtc and OccurredAtUtc from the field maps, ignoring case; null or blank
        /// names return false.
        /// </summary>
        private static bool IsUtcQueryField(string queryField)
        {
            return !string.IsNullOrWhiteSpace(queryField)
                && queryField.EndsWith("Utc", StringComparison.OrdinalIgnoreCase);
        }

        private static bool IsBooleanQueryField(string queryField)
        {
            return string.Equals(queryField, "IsSuccessful", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Maps the Yes and On resource strings to True and the No and Off strings to False,
        /// ignoring case, so the Yes or No text the coordinator shows in the Successful column
        /// filters back to a boolean. A real bool is written as True or False, blank text becomes
        /// empty, and any other text passes through unchanged.
        /// </summary>
        private static string NormalizeBooleanFilterValue(object value)
        {
            if (value is bool boolValue)
            {
                return boolValue ? bool.TrueString : bool.FalseString;
            }

            string text = value.ToString();
            if (string.IsNullOrWhiteSpace(text))
            {
                return string.Empty;
            }

            if (text.Equals(Resources.Yes, StringComparison.OrdinalIgnoreCase)
                || text.Equals(Resources.On, StringComparison.OrdinalIgnoreCase))
            {
                return bool.TrueString;
            }

            if (text.Equals(Resources.No, StringComparison.OrdinalIgnoreCase)
                || text.Equals(Resources.Off, StringComparison.OrdinalIgnoreCase))
            {
                return bool.FalseString;
            }

            return text;
        }

        /// <summary>
        /// Compares the value's name rather than its type, so only a value named Descending gives
        /// descending order; null or any other value is ascending.
        /// </summary>
        private static AuditLogSortDirection ParseSortDirection(object sortDirection)
        {
            if (sortDirection is null)
            {
                return AuditLogSortDirection.Ascending;
            }

            string value = sortDirection.ToString();

            return string.Equals(value, nameof(AuditLogSortDirection.Descending), StringComparison.OrdinalIgnoreCase)
                ? AuditLogSortDirection.Descending
                : AuditLogSortDirection.Ascending;
        }

        /// <summary>
        /// Equals and NotEquals depend on the value: a null value gives IsNull or IsNotNull, and a
        /// blank string such as " " gives IsEmpty or IsNotEmpty. The remaining listed types map one
        /// to one, and any other FilterType throws NotSupportedException.
        /// </summary>
        private static AuditLogFilterOperator ParseFilterOperator(FilterPredicate predicate)
        {
            switch (predicate.FilterType)
            {
                case FilterType.NotEquals:
                    if (predicate.FilterValue is null)
                    {
                        return AuditLogFilterOperator.IsNotNull;
                    }

                    if (predicate.FilterValue is string text && string.IsNullOrWhiteSpace(text))
                    {
                        return AuditLogFilterOperator.IsNotEmpty;
                    }

                    return AuditLogFilterOperator.NotEquals;

                case FilterType.Equals:
                    if (predicate.FilterValue is null)
                    {
                        return AuditLogFilterOperator.IsNull;
                    }

                    if (predicate.FilterValue is string value && string.IsNullOrWhiteSpace(value))
                    {
                        return AuditLogFilterOperator.IsEmpty;
                    }

                    return AuditLogFilterOperator.Equals;

                case FilterType.GreaterThan:
                    return AuditLogFilterOperator.GreaterThan;

                case FilterType.LessThan:
                    return AuditLogFilterOperator.LessThan;

                case FilterType.GreaterThanOrEqual:
                    return AuditLogFilterOperator.GreaterThanOrEqual;

                case FilterType.LessThanOrEqual:
                    return AuditLogFilterOperator.LessThanOrEqual;

                case FilterType.Contains:
                    return AuditLogFilterOperator.Contains;

                case FilterType.NotContains:
                    return AuditLogFilterOperator.NotContains;

                case FilterType.StartsWith:
                    return AuditLogFilterOperator.StartsWith;

                case FilterType.NotStartsWith:
                    return AuditLogFilterOperator.NotStartsWith;

                case FilterType.EndsWith:
                    return AuditLogFilterOperator.EndsWith;

                case FilterType.NotEndsWith:
                    return AuditLogFilterOperator.NotEndsWith;

                default:
                    throw new NotSupportedException(
                        ResourceFormats.UnsupportedFilterOperator(predicate.FilterType.ToString()));
            }
        }

        /// <summary>
        /// Only a value named Or gives Or; null or anything else defaults to And.
        /// </summary>
        private static AuditLogPredicateType ParsePredicateType(object predicateType)
        {
            if (predicateType is null)
            {
                return AuditLogPredicateType.And;
            }

            string value = predicateType.ToString();

            return string.Equals(value, nameof(AuditLogPredicateType.Or), StringComparison.OrdinalIgnoreCase)
                ? AuditLogPredicateType.Or
                : AuditLogPredicateType.And;
        }

        /// <summary>
        /// Looks up a public instance property by name and returns null when the runtime type has
        /// none, which lets the callers read grid objects of different types. Callers pass only
        /// non-null items from EnumerateObject, since GetType would throw on null.
        /// </summary>
        private static object GetProperty(object source, string propertyName)
        {
            PropertyInfo property = source
                .GetType()
                .GetProperty(propertyName, BindingFlags.Public | BindingFlags.Instance);

            return property?.GetValue(source);
        }

        /// <summary>
        /// Returns null both when the property is missing and when its value is null.
        /// </summary>
        private static string GetStringProperty(object source, string propertyName)
        {
            return GetProperty(source, propertyName)?.ToString();
        }
    }
}
