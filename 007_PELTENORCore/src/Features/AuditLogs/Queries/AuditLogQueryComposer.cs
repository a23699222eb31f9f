/*
 * Turns audit-log paging, filter and sort descriptors into LINQ over any IQueryable<TModel>.
 * ApplyFilters and ApplySorts look up each descriptor's Field in caller-supplied dictionaries of
 * applier delegates. The typed helpers here build expression-tree predicates and orderings from a
 * selector's own parameter and body, so a query provider can translate them. Value text is parsed
 * per field type, and a missing field, bad value or unsupported operator throws rather than being
 * skipped.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;

namespace PELTENOR.Core.Features.AuditLogs.Queries;

public static class AuditLogQueryComposer
{
    /// <summary>
    /// Converts a 1-based page number into a skip/take pair: PageNumber 3 with PageSize 20 gives
    /// skip 40 and take 20, and page 1 gives skip 0. A null request, or a page number or size below
    /// 1, throws instead of being clamped.
    /// </summary>
    public static void GetPaging(this AuditLogQueryRequest request, out int skip, out int take)
    {
        if (request == null)
        {
            throw new ArgumentNullException(nameof(request));
        }

        if (request.PageNumber < 1)
        {
            throw new ArgumentOutOfRangeException(nameof(request.PageNumber), "PageNumber must be >= 1.");
        }

        if (request.PageSize < 1)
        {
            throw new ArgumentOutOfRangeException(nameof(request.PageSize), "PageSize must be >= 1.");
        }

        // checked makes a product beyond int.MaxValue throw OverflowException instead of wrapping
        // to a negative skip; for example, page 2,000,000 with size 2,000 would need
        // 3,999,998,000.
        skip = checked((request.PageNumber - 1) * request.PageSize);
        take = request.PageSize;
    }

    /// <summary>
    /// Combines filters left to right with no precedence. The first non-null filter starts from the
    /// unfiltered query, an Or filter is applied to the unfiltered query and unioned in, and any
    /// other filter narrows the running result. So A, Or B, And C yields (A or B) and C, and the
    /// first filter's own Predicate is never read.
    /// </summary>
    internal static IQueryable<TModel> ApplyFilters<TModel>(
        this IQueryable<TModel> query,
        IReadOnlyList<AuditLogFilterDescriptor> filters,
        IDictionary<string, AuditLogFilterApplier<TModel>> fieldFilters)
    {
        if (query == null)
        {
            throw new ArgumentNullException(nameof(query));
        }

        if (fieldFilters == null)
        {
            throw new ArgumentNullException(nameof(fieldFilters));
        }

        if (filters == null || filters.Count == 0)
        {
            return query;
        }

        IQueryable<TModel>? filteredQuery = null;


        foreach (var filter in filters)
        {
            // Null entries are skipped, so a list that holds only nulls leaves filteredQuery null
            // and returns the original query.
            if (filter == null)
            {
                continue;
            }

            if (string.IsNullOrWhiteSpace(filter.Field))
            {
                throw new ArgumentException("Filter field is required.", nameof(filters));
            }
          

            // Lookup uses the dictionary's own comparer, so whether field names are case-sensitive
            // depends on how fieldFilters was built; an unknown field throws.
            if (!fieldFilters.TryGetValue(filter.Field, out var applyFilter))
            {
                throw new ArgumentException($"Unsupported filter field: {filter.Field}", nameof(filters));
            }

            if ( filteredQuery == null)
            {
                filteredQuery = applyFilter(query, filter);
            }
            else if ( filter.Predicate == AuditLogPredicateType.Or)
            {
                // An Or branch starts again from the original query rather than the accumulated
                // one; Concat followed by Distinct then forms a set union, so a row that matches
                // both sides appears once.
                var orPredicate = applyFilter(query, filter);

                filteredQuery = filteredQuery.Concat(orPredicate)
                    .Distinct();
            }
            else
            {
                // Any Predicate value other than Or acts as And, narrowing the running result.
                filteredQuery = applyFilter(filteredQuery, filter);
            }
        }

        // return the filtered, or original query
        return filteredQuery ?? query;
    }

    /// <summary>
    /// Builds a multi-key ordering in list order. Each applier receives the unordered query plus
    /// the ordering so far (null for the first entry), so the first sort becomes the primary key
    /// and later ones break ties. defaultSort is used only when no usable sort is given; it is not
    /// appended after the caller's sorts.
    /// </summary>
    internal static IOrderedQueryable<TModel> ApplySorts<TModel>(
        this IQueryable<TModel> query,
        IReadOnlyList<AuditLogSortDescriptor> sorts,
        IDictionary<string, AuditLogSortApplier<TModel>> fieldSorts,
        Func<IQueryable<TModel>, IOrderedQueryable<TModel>> defaultSort)
    {
        if (query == null)
        {
            throw new ArgumentNullException(nameof(query));
        }

        if (fieldSorts == null)
        {
            throw new ArgumentNullException(nameof(fieldSorts));
        }

        // defaultSort is required even when caller sorts are present, because this check runs
        // before the list is examined.
        if (defaultSort == null)
        {
            throw new ArgumentNullException(nameof(defaultSort));
        }

        if (sorts == null || sorts.Count == 0)
        {
            return defaultSort(query);
        }

        
        IOrderedQueryable<TModel>? orderedQuery = null;

        foreach (var sort in sorts)
        {
            if (sort == null)
            {
                continue;
            }

            if (string.IsNullOrWhiteSpace(sort.Field))
            {
                throw new ArgumentException("Sort field is required.", nameof(sorts));
            }

            if (!fieldSorts.TryGetValue(sort.Field, out var sortApplier))
            {
                throw new ArgumentException($"Unsupported sort field: {sort.Field}", nameof(sorts));
            }

            // Only Descending reverses the order; any other Direction value sorts ascending.
            orderedQuery = sortApplier(query, orderedQuery, sort.Direction == AuditLogSortDirection.Descending);
        }

        // If every entry was null, orderedQuery is still null and the default ordering applies.
        return orderedQuery ?? defaultSort(query);
    }

    /// <summary>
    /// With no prior ordering, this starts a new OrderBy or OrderByDescending on source; otherwise
    /// it appends ThenBy or ThenByDescending to ordered and ignores source. For example, sorting by
    /// X descending and then by Y gives OrderByDescending(X).ThenBy(Y).
    /// </summary>
    public static IOrderedQueryable<TModel> ApplySort<TModel, TValue>(
        this IQueryable<TModel> source,
        IOrderedQueryable<TModel>? ordered,
        Expression<Func<TModel, TValue>> selector,
        bool descending)
    {
        if (selector == null)
        {
            throw new ArgumentNullException(nameof(selector));
        }

        if (ordered == null)
        {
            // source is needed only for the first key, because later keys chain from ordered.
            if (source == null)
            {
                throw new ArgumentNullException(nameof(source));
            }

            return descending
                ? source.OrderByDescending(selector)
                : source.OrderBy(selector);
        }

        return descending
            ? ordered.ThenByDescending(selector)
            : ordered.ThenBy(selector);
    }

    /// <summary>
    /// Builds a Where predicate from the selector's body and reuses the selector's parameter, so
    /// the new lambda binds the same row variable. Ordering comparisons such as GreaterThan are not
    /// handled for strings and throw NotSupportedException.
    /// </summary>
    public static IQueryable<TModel> ApplyStringFilter<TModel>(
        this IQueryable<TModel> query,
        Expression<Func<TModel, string?>> selector,
        AuditLogFilterDescriptor filter)
    {
        if (query == null)
        {
            throw new ArgumentNullException(nameof(query));
        }

        if (selector == null)
        {
            throw new ArgumentNullException(nameof(selector));
        }

        if (filter == null)
        {
            throw new ArgumentNullException(nameof(filter));
        }       

        // A null Value becomes the empty string. So Equals with no value matches only empty
        // strings, and Contains with no value matches every non-null string.
        var filterValueText = filter.Value ?? string.Empty;
        var parameter = selector.Parameters[0];
        var member = selector.Body;
        var filterValueConstant = Expression.Constant(filterValueText, typeof(string));
        // AndAlso evaluates this guard first, so a null member yields false instead of a method
        // call on null when the tree runs in memory.
        var nonNullCheck = Expression.NotEqual(member, Expression.Constant(null, typeof(string)));
        // The positive text operators exclude null members, while their negations also match
        // nulls. For example, NotContains "err" matches null and "ok" but not "error". IsEmpty
        // matches only exact empty strings, so a null member fails both IsEmpty and IsNotEmpty.
        Expression body = filter.Operator switch
        {
            AuditLogFilterOperator.Equals => Expression.Equal(member, filterValueConstant),
            AuditLogFilterOperator.NotEquals => Expression.NotEqual(member, filterValueConstant),
            AuditLogFilterOperator.Contains => Expression.AndAlso(nonNullCheck, Expression.Call(member, nameof(string.Contains), Type.EmptyTypes, filterValueConstant)),
            AuditLogFilterOperator.NotContains => Expression.OrElse(
                Expression.Equal(member, Expression.Constant(null, typeof(string))),
                Expression.Not(Expression.Call(member, nameof(string.Contains), Type.EmptyTypes, filterValueConstant))),
            AuditLogFilterOperator.StartsWith => Expression.AndAlso(nonNullCheck, Expression.Call(member, nameof(string.StartsWith), Type.EmptyTypes, filterValueConstant)),
            AuditLogFilterOperator.NotStartsWith => Expression.OrElse(
                Expression.Equal(member, Expression.Constant(null, typeof(string))),
                Expression.Not(Expression.Call(member, nameof(string.StartsWith), Type.EmptyTypes, filterValueConstant))),
            AuditLogFilterOperator.EndsWith => Expression.AndAlso(nonNullCheck, Expression.Call(member, nameof(string.EndsWith), Type.EmptyTypes, filterValueConstant)),
            AuditLogFilterOperator.NotEndsWith => Expression.OrElse(
                Expression.Equal(member, Expression.Constant(null, typeof(string))),
                Expression.Not(Expression.Call(member, nameof(string.EndsWith), Type.EmptyTypes, filterValueConstant))),
            AuditLogFilterOperator.IsNull => Expression.Equal(member, Expression.Constant(null, typeof(string))),
            AuditLogFilterOperator.IsNotNull => Expression.NotEqual(member, Expression.Constant(null, typeof(string))),
            AuditLogFilterOperator.IsEmpty => Expression.Equal(member, Expression.Constant(string.Empty, typeof(string))),
            AuditLogFilterOperator.IsNotEmpty => Expression.AndAlso(nonNullCheck, Expression.NotEqual(member, Expression.Constant(string.Empty, typeof(string)))),
            _ => throw new NotSupportedException($"Operator not supported for string fields: {filter.Operator}")
        };
        var lambda = Expression.Lambda<Func<TModel, bool>>(body, parameter);

        return query.Where(lambda);
    }

    /// <summary>
    /// Only the four null and empty checks work without a Value. Every other operator returns true,
    /// including operators that some typed helpers reject.
    /// </summary>
    public static bool OperatorRequiresValue( AuditLogFilterOperator filterOperator)
    {       
        switch (filterOperator)
        {
            case AuditLogFilterOperator.IsNull:
            case AuditLogFilterOperator.IsNotNull:
            case AuditLogFilterOperator.IsEmpty:
            case AuditLogFilterOperator.IsNotEmpty:
                return false;

            default:
                return true;
        }
    }

    /// <summary>
    /// IsNull and IsNotNull skip parsing. Because DateTime is a non-nullable value type,
    /// ApplyComparableFilter turns them into constant false (no rows) and constant true (all rows).
    /// Any other operator needs a Value that parses. Parsing comes before the operator check, so
    /// Contains with a valid date throws NotSupportedException rather than FormatException.
    /// </summary>
    public static IQueryable<TModel> ApplyDateTimeFilter<TModel>(
        this IQueryable<TModel> query,
        Expression<Func<TModel, DateTime>> selector,
        AuditLogFilterDescriptor filter)
    {
        if (query == null)
        {
            throw new ArgumentNullException(nameof(query));
        }

        if (selector == null)
        {
            throw new ArgumentNullException(nameof(selector));
        }

        if (filter == null)
        {
            throw new ArgumentNullException(nameof(filter));
        }

        if (filter.Operator == AuditLogFilterOperator.IsNull ||
            filter.Operator == AuditLogFilterOperator.IsNotNull)
        {
            return ApplyComparableFilter<TModel, DateTime>(
                query,
                selector,
                filter);
        }

        // Uses invariant culture, tolerates surrounding and inner whitespace, and applies
        // RoundtripKind, so a value ending in Z parses with Kind Utc and a value without zone
        // information keeps Kind Unspecified. A null Value fails TryParse and leads to
        // FormatException.
        if (!DateTime.TryParse(
            filter.Value,
            CultureInfo.InvariantCulture,
            DateTimeStyles.AllowLeadingWhite | DateTimeStyles.AllowTrailingWhite | DateTimeStyles.AllowInnerWhite | DateTimeStyles.RoundtripKind,
            out var parsedDateTime))
        {
            throw new FormatException($"Invalid DateTime filter value: {filter.Value ?? string.Empty}");
        }

        return ApplyComparableFilter<TModel, DateTime>(
            query,
            selector,
            filter,
            parsedDateTime);
    }

    
    
    public static IQueryable<TModel> ApplyBooleanFilter<TModel>(
        this IQueryable<TModel> query,
        Expression<Func<TModel, bool>> selector,
        AuditLogFilterDescriptor filter)
    {
        // The operator is checked before the value. A null filter therefore throws
        // ArgumentNullException here, and the later filter! depends on that.
        EnsureEqualsOrNotEqualsOperator(filter, "bool");

        if (!TryParseBooleanFilterValue(filter?.Value, out var parsedBoolValue))
        {
            throw new FormatException($"Invalid bool filter value: {filter?.Value ?? string.Empty}");
        }

        return ApplyComparableFilter<TModel, bool>(
            query,
            selector,
            filter!,
            parsedBoolValue);
    }

    /// <summary>
    /// Trims, then calls bool.TryParse, which accepts "true" and "false" in any letter case; "1",
    /// "yes" and null fail.
    /// </summary>
    private static bool TryParseBooleanFilterValue(string? value, out bool parsed)
    {
        return bool.TryParse(value?.Trim(), out parsed);
    }

    
    /// <summary>
    /// Follows the same flow as the bool filter: only Equals and NotEquals are allowed, then
    /// Guid.TryParse runs, and a null or malformed value throws FormatException. Unlike the
    /// nullable variant, a null filter throws here instead of returning the query.
    /// </summary>
    public static IQueryable<TModel> ApplyGuidFilter<TModel>(
        this IQueryable<TModel> query,
        Expression<Func<TModel, Guid>> selector,
        AuditLogFilterDescriptor filter)
    {
        EnsureEqualsOrNotEqualsOperator(filter, "Guid");

        if (!Guid.TryParse(filter?.Value, out var parsedGuidValue))
        {
            throw new FormatException($"Invalid Guid filter value: {filter?.Value ?? string.Empty}");
        }

        return ApplyComparableFilter<TModel, Guid>(
            query,
            selector,
            filter!,
            parsedGuidValue);
    }

    /// <summary>
    /// A null filter returns the query unchanged. IsNull and IsNotNull compare the Guid? member
    /// with a real null, because the type is nullable. Other operators are limited to Equals and
    /// NotEquals, and a blank Value is rejected before parsing is tried.
    /// </summary>
    public static IQueryable<TModel> ApplyNullableGuidFilter<TModel>(
        this IQueryable<TModel> query,
        Expression<Func<TModel, Guid?>> selector,
        AuditLogFilterDescriptor filter)
    {
        if (filter == null)
        {
            return query;
        }

        if (filter.Operator == AuditLogFilterOperator.IsNull ||
            filter.Operator == AuditLogFilterOperator.IsNotNull)
        {
            return ApplyComparableFilter<TModel, Guid?>(
                query,
                selector,
                filter);
        }

        EnsureEqualsOrNotEqualsOperator(filter, "Guid");

        var value = filter.Value;
        if (string.IsNullOrWhiteSpace(value))
        {
            throw new FormatException("Invalid Guid filter value: no value provided");
        }

        if (!Guid.TryParse(value, out var parsedGuidValue))
        {
            throw new FormatException($"Invalid Guid filter value: {value}");
        }

        // parsedGuidValue converts to Guid?, so the constant has the same type as the member in
        // the lifted equality.
        return ApplyComparableFilter<TModel, Guid?>(
            query,
            selector,
            filter,
            parsedGuidValue);
    }

    
    /// <summary>
    /// Follows the nullable Guid variant but with no operator restriction here: Equals, NotEquals
    /// and the four ordering comparisons reach ApplyComparableFilter. Text operators throw
    /// NotSupportedException there, but only after the value has parsed.
    /// </summary>
    public static IQueryable<TModel> ApplyNullableIntFilter<TModel>(
        this IQueryable<TModel> query,
        Expression<Func<TModel, int?>> selector,
        AuditLogFilterDescriptor filter)
    {
        if (filter == null)
        {
            return query;
        }

        if (filter.Operator == AuditLogFilterOperator.IsNull ||
            filter.Operator == AuditLogFilterOperator.IsNotNull)
        {
            return ApplyComparableFilter<TModel, int?>(
                query,
                selector,
                filter);
        }

        var value = filter.Value;
        if (string.IsNullOrWhiteSpace(value))
        {
            throw new FormatException("Invalid int filter value: no value provided");
        }

        // NumberStyles.Integer allows surrounding whitespace and a leading sign, so " -5 " parses
        // to -5. Values such as "1,000", "2.5" or anything outside int range fail and throw
        // FormatException.
        if (!int.TryParse(
            value,
            NumberStyles.Integer,
            CultureInfo.InvariantCulture,
            out var parsedIntValue))
        {
            throw new FormatException($"Invalid int filter value: {value}");
        }

        return ApplyComparableFilter<TModel, int?>(
            query,
            selector,
            filter,
            parsedIntValue);
    }

    /// <summary>
    /// Shared predicate builder for typed fields. The constant is typed as TValue, so both operands
    /// have the member's type, and comparisons on int? or Guid? are lifted. The callers here omit
    /// value only for IsNull and IsNotNull, whose branches never use the default constant.
    /// </summary>
    private static IQueryable<TModel> ApplyComparableFilter<TModel, TValue>(
        IQueryable<TModel> query,
        Expression<Func<TModel, TValue>> selector,
        AuditLogFilterDescriptor filter,
        TValue value = default)
    {
        if (query == null)
        {
            throw new ArgumentNullException(nameof(query));
        }

        if (selector == null)
        {
            throw new ArgumentNullException(nameof(selector));
        }

        if (filter == null)
        {
            throw new ArgumentNullException(nameof(filter));
        }

        var parameter = selector.Parameters[0];
        var member = selector.Body;
        var valueConstant = Expression.Constant(value, typeof(TValue));
        Expression body;

        Type valueType = typeof(TValue);
        // True for reference types and Nullable<T>: int? and Guid? give true, while DateTime, bool
        // and Guid give false.
        var isReferenceOrNullable =
            !valueType.IsValueType ||
            Nullable.GetUnderlyingType(valueType) != null;

        switch (filter.Operator)
        {
            case AuditLogFilterOperator.Equals:
                body = Expression.Equal(member, valueConstant);
                break;

            case AuditLogFilterOperator.NotEquals:
                body = Expression.NotEqual(member, valueConstant);
                break;

            case AuditLogFilterOperator.GreaterThan:
                body = Expression.GreaterThan(member, valueConstant);
                break;

            case AuditLogFilterOperator.GreaterThanOrEqual:
                body = Expression.GreaterThanOrEqual(member, valueConstant);
                break;

            case AuditLogFilterOperator.LessThan:
                body = Expression.LessThan(member, valueConstant);
                break;

            case AuditLogFilterOperator.LessThanOrEqual:
                body = Expression.LessThanOrEqual(member, valueConstant);
                break;

            case AuditLogFilterOperator.IsNull:
                if (isReferenceOrNullable)
                {
                    body = Expression.Equal(member, Expression.Constant(null, member.Type));
                }
                else
                {
                    // A non-nullable member can never be null, so IsNull keeps no rows, and
                    // IsNotNull below keeps every row.
                    body = Expression.Constant(false);
                }
                break;

            case AuditLogFilterOperator.IsNotNull:
                if (isReferenceOrNullable)
                {
                    body = Expression.NotEqual(member, Expression.Constant(null, member.Type));
                }
                else
                {
                    body = Expression.Constant(true);
                }
                break;

            default:
                // Reached by text operators such as Contains or StartsWith on non-string fields.
                throw new NotSupportedException($"Operator not supported for field type: {filter.Operator}");
        }

        var lambda = Expression.Lambda<Func<TModel, bool>>(body, parameter);

        return query.Where(lambda);
    }

    /// <summary>
    /// Guards bool and Guid fields, which support only equality. fieldTypeName is used only in the
    /// exception message.
    /// </summary>
    private static void EnsureEqualsOrNotEqualsOperator(AuditLogFilterDescriptor filter, string fieldTypeName)
    {
        if (filter == null)
        {
            throw new ArgumentNullException(nameof(filter));
        }

        switch (filter.Operator)
        {
            case AuditLogFilterOperator.Equals:
            case AuditLogFilterOperator.NotEquals:
                return;

            default:
                throw new NotSupportedException($"Operator not supported for {fieldTypeName} fields: {filter.Operator}. Supported operators: Equals, NotEquals.");
        }
    }

    
}
