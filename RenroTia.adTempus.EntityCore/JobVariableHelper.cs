/*
 * Stores each job variable's value as a string and converts it to and from typed values, expands
 * %name% and %name{format}% tokens in text, checks and assigns new values by type, and compares
 * two variable collections. Typed getters parse the stored string with a preferred exact format
 * first and a general parse second, and return null when the string is empty or unparsable. The
 * date and time setters write that same preferred format, and every setter also sets the
 * variable's type. ExpandTokens looks variables up by name, ignoring case, and renders each token
 * through ApplyFormat. ApplyFormat picks a Format helper by the variable's type, and each helper
 * reads the value through a typed getter. TrySet and ValidForType share the TryParse helpers for
 * boolean, date and time input.
 */
using RenroTia.adTempus.Shared;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using JetBrains.Annotations;

namespace RenroTia.adTempus.EntityCore;

/// <summary>
/// All members are static, and the only shared state is the compiled token pattern. In that
/// pattern, group 1 is the name (no %, { or }), group 2 is the optional braced part and group 3 is
/// the format inside the braces, so %count{N0}% gives name count and format N0.
/// </summary>
public static class JobVariableHelper
{
    // Match a job variable token, e.g. %month% or %date_{yyyy_MM_dd}%
    private static readonly Regex VariableTokenMatchPattern = new Regex(@"%([^%{}]+)({([^}]+)})?%",
        RegexOptions.IgnoreCase | RegexOptions.Compiled);

    /// <summary>
    /// Rewrites source in place and also returns it. Whole passes repeat until a pass finds no
    /// token naming a known variable, or until 100 passes have run, so values that themselves
    /// contain tokens are expanded too. changesMade reports whether any token naming a known
    /// variable was found.
    /// </summary>
    public static StringBuilder ExpandTokens(StringBuilder source, IJobVariableContainer container, out bool changesMade)
    {
        var keepDoing = true;

        changesMade = false;

        var allVariables = container.GetValues();

        // Lookups ignore case, so %Month% and %MONTH% resolve to the same variable. A later entry
        // with the same name overwrites an earlier one.
        var allJobVarDict = new Dictionary<string, IJobVariable>(StringComparer.OrdinalIgnoreCase);

        foreach (var entry in allVariables)
        {
            allJobVarDict[entry.Name] = entry;
        }

        for (var loopCounter = 0; loopCounter < 100 && keepDoing; loopCounter++)
        {
            // Reset at the start of each pass. Only a token that names a known variable sets it
            // again, and that is true even when the self-reference check below leaves the token in
            // place.
            keepDoing = false;

            var searchStartIndex = 0;

            while (searchStartIndex < source.Length)
            {
                // The builder is turned into a new string for every match attempt, because Regex
                // cannot search a StringBuilder and the text changes after each replacement.
                var thisMatch = VariableTokenMatchPattern.Match(source.ToString(), searchStartIndex);

                if (!thisMatch.Success)
                {
                    break;
                }

                // Unknown names are left untouched, and scanning resumes one character past the
                // match start so that a closing % can open the next token. For example, in "%a%b%"
                // with a unknown, the next search starts at index 1 and finds "%b%" at index 2.
                var tokenName = thisMatch.Groups[1].Value;

                if (allJobVarDict.TryGetValue(tokenName, out var thisVariable))
                {
                    changesMade = true;

                    keepDoing = true;

                    // Found a job variable that we care about. Get its setting, and format, if any.
                    string tokenValue;

                    // Group 2 succeeds only when braces are present, and then group 3 is non-empty
                    // because the pattern needs at least one character inside the braces.
                    if (thisMatch.Groups[2].Success)
                    {
                        tokenValue = ApplyFormat(thisVariable, thisMatch.Groups[3].Value);
                    }
                    else
                    {
                        tokenValue = ValueAsString(thisVariable);
                    }

                    // Make sure the replacement value does not contain a reference back to the original variable. If so, that's an infinite loop
                    if (!StringContainsVariableReference(thisVariable.Name, tokenValue))
                    {
                        // StringBuilder.Replace swaps every occurrence of the exact token text,
                        // not just this match, so repeats of the same token are all filled in one
                        // step. For example, "a %x% b" with x = "5" becomes "a 5 b", and the scan
                        // resumes at index 2 + 1 = 3, just after the inserted value.
                        source.Replace(thisMatch.Value, tokenValue);
                    }

                    // we may have skipped over some removed text, so don't set the search start index to the end of the removed text.
                    // instead, scan just after the inserted value.
                    searchStartIndex = thisMatch.Index + tokenValue.Length;
                }
                else
                {
                    // Not a match, so continue scanning after the match.
                    searchStartIndex = thisMatch.Index + 1;
                }
            }
        }

        return source;
    }

    /// <summary>
    /// Builds a pattern for this one name that ignores case, allows whitespace inside the percent
    /// signs and accepts an optional braced format, so "% X {N0} %" counts as a reference to x. The
    /// name is escaped, so characters such as . or + match literally.
    /// </summary>
    private static bool StringContainsVariableReference(string variableName, [NotNull] string source)
    {
        if (source == null)
        {
            throw new ArgumentNullException(nameof(source));
        }

        // Use the custom regex pattern for matching, but append the variable name we want to look for.
        return Regex.IsMatch(source, @"%\s*" + Regex.Escape(variableName) + @"\s*({[^}]+}){0,1}\s*%",
            RegexOptions.IgnoreCase);
    }

    /// <summary>
    /// Returns an empty string instead of null, so ExpandTokens can insert the result and read its
    /// Length.
    /// </summary>
    public static string ValueAsString(IJobVariable variable)
    {
        if (variable.Value == null)
        {
            return "";
        }

        return variable.Value;
    }

    /// <summary>
    /// The format string is ignored. A parsed value renders as True or False through bool.ToString,
    /// and empty or unparsable text renders as an empty string.
    /// </summary>
    private static string FormatBoolean(IJobVariable variable, string formatString)
    {
        var variableValue = GetBooleanValue(variable);

        if (!variableValue.HasValue) return "";

        return variableValue.Value.ToString();
    }

    /// <summary>
    /// Empty or non-integer text renders as an empty string. Otherwise the format goes to
    /// int.ToString, so %n{D4}% with value 7 gives 0007.
    /// </summary>
    private static string FormatInteger(IJobVariable variable, string formatString)
    {
        var variableValue = GetIntegerValue(variable);

        if (!variableValue.HasValue) return "";

        return variableValue.Value.ToString(formatString);
    }

    /// <summary>
    /// Used for DateTime, Date and Time variables alike, so all three are read through
    /// GetDateTimeValue's parsing and not through their own type's preferred format.
    /// </summary>
    private static string FormatDateTime(IJobVariable variable, string formatString)
    {
        var variableValue = GetDateTimeValue(variable);
        if (!variableValue.HasValue) return "";

        return variableValue.Value.ToString(formatString);
    }

    /// <summary>
    /// Works like FormatInteger but for decimals: 2.5 with format F2 gives 2.50 under a culture
    /// that uses a period as the decimal separator.
    /// </summary>
    private static string FormatDecimal(IJobVariable variable, string formatString)
    {
        var variableValue = GetDecimalValue(variable);

        if (!variableValue.HasValue) return "";

        return variableValue.Value.ToString(formatString);
    }

    /// <summary>
    /// An empty format returns the raw stored string. Otherwise the variable's type picks the
    /// formatter, and String or any other unlisted type ignores the format and returns the raw
    /// string.
    /// </summary>
    public static string ApplyFormat(IJobVariable variable, string formatString)
    {
        if (string.IsNullOrEmpty(formatString))
        {
            return ValueAsString(variable);
        }

        switch (variable.VariableType)
        {
            case JobVariableType.Boolean:
                return FormatBoolean(variable, formatString);

            case JobVariableType.DateTime:
            case JobVariableType.Date:
            case JobVariableType.Time:
                return FormatDateTime(variable, formatString);

            case JobVariableType.Decimal:
                return FormatDecimal(variable, formatString);

            case JobVariableType.Integer:
                return FormatInteger(variable, formatString);


            default:
                return ValueAsString(variable);
        }
    }

    /// <summary>
    /// Returns the stored string unchanged, which may be null, unlike ValueAsString.
    /// </summary>
    public static string GetStringValue(IJobVariable variable)
    {
        return variable.Value;
    }

    /// <summary>
    /// Sets the type to String as well as the value, so any earlier typed meaning is discarded.
    /// </summary>
    public static void SetStringValue(IJobVariable variable, string value)
    {
        variable.Value = value;
        variable.VariableType = JobVariableType.String;
    }

    /// <summary>
    /// Empty text and text that int.TryParse rejects, including numbers outside the int range, both
    /// yield null, so callers cannot tell a missing value from an invalid one.
    /// </summary>
    public static int? GetIntegerValue(IJobVariable variable)
    {
        var valueString = variable.Value;
        if (string.IsNullOrEmpty(valueString))
        {
            return null;
        }

        var returnValue = 0;

        if (int.TryParse(valueString, out returnValue))
        {
            return returnValue;
        }

        return null;
    }

    /// <summary>
    /// The type is set before the null check, so a null value still marks the variable as Integer,
    /// with a null string.
    /// </summary>
    public static void SetIntegerValue(IJobVariable variable, int? value)
    {
        variable.VariableType = JobVariableType.Integer;

        if (value == null)
        {
            variable.Value = null;
            return;
        }

        variable.Value = value.Value.ToString();
    }

    /// <summary>
    /// Parsed with decimal.TryParse under the current culture; empty or unparsable text yields
    /// null.
    /// </summary>
    public static decimal? GetDecimalValue(IJobVariable variable)
    {
        var valueString = variable.Value;
        if (string.IsNullOrEmpty(valueString))
        {
            return null;
        }

        decimal returnValue = 0;

        if (decimal.TryParse(valueString, out returnValue))
        {
            return returnValue;
        }

        return null;
    }

    /// <summary>
    /// Same as SetIntegerValue: the type always becomes Decimal, and null clears the value.
    /// </summary>
    public static void SetDecimalValue(IJobVariable variable, decimal? value)
    {
        variable.VariableType = JobVariableType.Decimal;

        if (value == null)
        {
            variable.Value = null;
            return;
        }

        variable.Value = value.Value.ToString();
    }

    /// <summary>
    /// Tries the exact yyyy-MM-dd HH:mm:ss.fff form written by SetDateTimeValue first, then falls
    /// back to DateTime.TryParse for other inputs. Empty or unparsable text yields null.
    /// </summary>
    public static DateTime? GetDateTimeValue(IJobVariable variable)
    {
        var valueString = variable.Value;
        if (string.IsNullOrEmpty(valueString))
        {
            return null;
        }

        DateTime returnValue;

        // See if it's in our "preferred" format first...
        if (DateTime.TryParseExact(valueString, "yyyy-MM-dd HH:mm:ss.fff", null, DateTimeStyles.None, out returnValue))
        {
            return returnValue;
        }

        // try other formats
        if (DateTime.TryParse(valueString, out returnValue))
        {
            return returnValue;
        }

        // that didn't work, return nothing
        return null;
    }

    /// <summary>
    /// Writes the same pattern that GetDateTimeValue tries first, including milliseconds, so a
    /// value written here reads back through the exact branch.
    /// </summary>
    public static void SetDateTimeValue(IJobVariable variable, DateTime? value)
    {
        variable.VariableType = JobVariableType.DateTime;

        if (value == null)
        {
            variable.Value = null;
            return;
        }

        variable.Value = value.Value.ToString("yyyy-MM-dd HH:mm:ss.fff");
    }

    /// <summary>
    /// Same two-step parse as GetDateTimeValue, with yyyy-MM-dd as the exact form, which is what
    /// SetDateValue writes.
    /// </summary>
    public static DateTime? GetDateValue(IJobVariable variable)
    {
        var valueString = variable.Value;
        if (string.IsNullOrEmpty(valueString))
        {
            return null;
        }

        DateTime returnValue;

        // See if it's in our "preferred" format first...
        if (DateTime.TryParseExact(valueString, "yyyy-MM-dd", null, DateTimeStyles.None, out returnValue))
        {
            return returnValue;
        }

        // try other formats
        if (DateTime.TryParse(valueString, out returnValue))
        {
            return returnValue;
        }

        // that didn't work, return nothing
        return null;
    }

    /// <summary>
    /// Only the date part is stored; any time of day on the value is dropped.
    /// </summary>
    public static void SetDateValue(IJobVariable variable, DateTime? value)
    {
        variable.VariableType = JobVariableType.Date;

        if (value == null)
        {
            variable.Value = null;
            return;
        }

        variable.Value = value.Value.ToString("yyyy-MM-dd");
    }

    /// <summary>
    /// Tries exact HH:mm:ss.fff first, matching SetTimeValue, then the general parse. Unlike
    /// TryParseTime, it does not try the HH:mm and h:mmtt forms on their own.
    /// </summary>
    public static DateTime? GetTimeValue(IJobVariable variable)
    {
        var valueString = variable.Value;
        if (string.IsNullOrEmpty(valueString))
        {
            return null;
        }

        DateTime returnValue;

        // See if it's in our "preferred" format first...
        if (DateTime.TryParseExact(valueString, "HH:mm:ss.fff", null, DateTimeStyles.None, out returnValue))
        {
            return returnValue;
        }

        // try other formats
        if (DateTime.TryParse(valueString, out returnValue))
        {
            return returnValue;
        }

        // that didn't work, return nothing
        return null;
    }

    /// <summary>
    /// Only the time of day, to the millisecond, is stored; the date part is dropped.
    /// </summary>
    public static void SetTimeValue(IJobVariable variable, DateTime? value)
    {
        variable.VariableType = JobVariableType.Time;

        if (value == null)
        {
            variable.Value = null;
            return;
        }

        variable.Value = value.Value.ToString("HH:mm:ss.fff");
    }

    /// <summary>
    /// Accepts 1 and 0 first, then anything bool.TryParse accepts, such as true or FALSE. Any other
    /// text yields null.
    /// </summary>
    public static bool? GetBooleanValue(IJobVariable variable)
    {
        var valueString = variable.Value;
        if (string.IsNullOrEmpty(valueString))
        {
            return null;
        }

        if (variable.Value == "1")
        {
            return true;
        }

        if (variable.Value == "0")
        {
            return false;
        }

        bool returnValue = false;

        if (bool.TryParse(valueString, out returnValue))
        {
            return returnValue;
        }

        return null;
    }

    /// <summary>
    /// Stores 1 or 0 rather than True or False, and GetBooleanValue checks for those two strings
    /// before its general parse.
    /// </summary>
    public static void SetBooleanValue(IJobVariable variable, bool? value)
    {
        variable.VariableType = JobVariableType.Boolean;

        if (value == null)
        {
            variable.Value = null;
            return;
        }

        variable.Value = (value.Value ? "1" : "0");
    }

    /// <summary>
    /// Returns the typed value boxed as object. A nullable with no value boxes to a null reference,
    /// so empty or unparsable text gives null. String and unlisted types return the stored string.
    /// </summary>
    public static object ValueAsObject(IJobVariable variable)
    {
        switch (variable.VariableType)
        {
            case JobVariableType.Boolean:
                return GetBooleanValue(variable);

            case JobVariableType.DateTime:
                return GetDateTimeValue(variable);

            case JobVariableType.Date:
                return GetDateValue(variable);

            case JobVariableType.Time:
                return GetTimeValue(variable);

            case JobVariableType.Decimal:
                return GetDecimalValue(variable);

            case JobVariableType.Integer:
                return GetIntegerValue(variable);

            default:
                return variable.Value;
        }
    }

    /// <summary>
    /// Attempt to update a job variable to a new value and change its type.
    /// </summary>
    /// <param name="variable">Variable definition to update.</param>
    /// <param name="varType">New variable type.</param>
    /// <param name="newValue">New value</param>
    /// <returns>true if it worked; false if error.</returns>
    public static bool TrySet(IJobVariable variable, JobVariableType varType, string newValue)
    {
        // When parsing fails, the helper for that type changes nothing, so both type and value
        // stay as they were. Empty input is accepted for every typed case and stores a null value,
        // while String stores newValue as given. Unlisted types return false and change nothing.
        switch (varType)
        {
            case JobVariableType.String:
                SetStringValue(variable, newValue);
                return true;

            case JobVariableType.Boolean:
                return TrySetBoolean(variable, newValue);

            case JobVariableType.DateTime:
                return TrySetDateTime(variable, newValue);

            case JobVariableType.Time:
                return TrySetTime(variable, newValue);

            case JobVariableType.Date:
                return TrySetDate(variable, newValue);

            case JobVariableType.Decimal:
                return TrySetDecimal(variable, newValue);

            case JobVariableType.Integer:
                return TrySetInteger(variable, newValue);

            default:
                return false;
        }
    }

    /// <summary>
    /// Empty input returns false with the out value set to false. Callers that want empty input to
    /// mean null, such as TrySetBoolean, must check for it first.
    /// </summary>
    public static bool TryParseBoolean(string newValue, out bool returnValue)
    {
        returnValue = false;

        if (string.IsNullOrEmpty(newValue))
        {
            return false;
        }

        if (newValue == "1")
        {
            returnValue = true;
            return true;
        }

        if (newValue == "0")
        {
            returnValue = false;
            return true;
        }

        return bool.TryParse(newValue, out returnValue);
    }

    /// <summary>
    /// Empty input sets the type to Boolean and clears the value. Text that TryParseBoolean rejects
    /// leaves the variable untouched.
    /// </summary>
    private static bool TrySetBoolean(IJobVariable variable, string newValue)
    {
        if (string.IsNullOrEmpty(newValue))
        {
            SetBooleanValue(variable, null);
            return true;
        }

        if (TryParseBoolean(newValue, out var returnValue))
        {
            SetBooleanValue(variable, returnValue);
            return true;
        }

        return false;
    }

    private static bool TrySetDateTime(IJobVariable variable, string newValue)
    {
        if (string.IsNullOrEmpty(newValue))
        {
            SetDateTimeValue(variable, null);
            return true;
        }

        DateTime returnValue;

        if (TryParseDateTime(newValue, out returnValue))
        {
            SetDateTimeValue(variable, returnValue);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Shared by TrySetDateTime and ValidForType. It uses the same two-step order as
    /// GetDateTimeValue but reports success instead of returning null.
    /// </summary>
    public static bool TryParseDateTime(string newValue, out DateTime returnValue)
    {
        // See if it's in our "preferred" format first...
        if (DateTime.TryParseExact(newValue, "yyyy-MM-dd HH:mm:ss.fff", null, DateTimeStyles.None, out returnValue))
        {
            return true;
        }

        // try other formats
        if (DateTime.TryParse(newValue, out returnValue))
        {
            return true;
        }

        // that didn't work, return nothing
        return false;
    }

    private static bool TrySetDate(IJobVariable variable, string newValue)
    {
        if (string.IsNullOrEmpty(newValue))
        {
            SetDateValue(variable, null);
            return true;
        }

        DateTime returnValue;

        if (TryParseDate(newValue, out returnValue))
        {
            SetDateValue(variable, returnValue);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Same order as TryParseDateTime, with yyyy-MM-dd as the exact form.
    /// </summary>
    public static bool TryParseDate(string newValue, out DateTime returnValue)
    {
        // See if it's in our "preferred" format first...
        if (DateTime.TryParseExact(newValue, "yyyy-MM-dd", null, DateTimeStyles.None, out returnValue))
        {
            return true;
        }

        // try other formats
        if (DateTime.TryParse(newValue, out returnValue))
        {
            return true;
        }

        return false;
    }

    private static bool TrySetTime(IJobVariable variable, string newValue)
    {
        if (string.IsNullOrEmpty(newValue))
        {
            SetTimeValue(variable, null);
            return true;
        }

        DateTime returnValue;

        if (TryParseTime(newValue, out returnValue))
        {
            SetTimeValue(variable, returnValue);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Tries four forms in order: HH:mm:ss.fff, then HH:mm (such as 14:30), then h:mmtt (such as
    /// 2:30PM, using the current culture's AM/PM designators), then the general parse.
    /// </summary>
    public static bool TryParseTime(string newValue, out DateTime returnValue)
    {
        // See if it's in our "preferred" format first...
        if (DateTime.TryParseExact(newValue, "HH:mm:ss.fff", null, DateTimeStyles.None, out returnValue))
        {
            return true;
        }

        // try other formats
        if (DateTime.TryParseExact(newValue, "HH:mm", null, DateTimeStyles.None, out returnValue))
        {
            return true;
        }

        // try other formats
        if (DateTime.TryParseExact(newValue, "h:mmtt", null, DateTimeStyles.None, out returnValue))
        {
            return true;
        }

        // try other formats
        if (DateTime.TryParse(newValue, out returnValue))
        {
            return true;
        }

        return false;
    }

    /// <summary>
    /// Parses with decimal.TryParse directly, as ValidForType does. Empty input stores a null
    /// Decimal value and returns true.
    /// </summary>
    private static bool TrySetDecimal(IJobVariable variable, string newValue)
    {
        if (string.IsNullOrEmpty(newValue))
        {
            SetDecimalValue(variable, null);
            return true;
        }

        decimal returnValue = 0;

        if (decimal.TryParse(newValue, out returnValue))
        {
            SetDecimalValue(variable, returnValue);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Values outside the int range fail int.TryParse and leave the variable unchanged.
    /// </summary>
    private static bool TrySetInteger(IJobVariable variable, string newValue)
    {
        if (string.IsNullOrEmpty(newValue))
        {
            SetIntegerValue(variable, null);
            return true;
        }

        int returnValue = 0;

        if (int.TryParse(newValue, out returnValue))
        {
            SetIntegerValue(variable, returnValue);
            return true;
        }

        return false;
    }


    /// <summary>
    /// Treats source as the old set and target as the new set, matching entries by name while
    /// ignoring case. Target entries with no source match, or whose stored string differs, go to
    /// changes; source entries with no target match go to deletions. Only Value is compared, by
    /// ordinal string equality, so a type change with the same text is not reported. A duplicate
    /// name within either collection makes Dictionary.Add throw.
    /// </summary>
    public static void CompareCollections(System.Collections.IEnumerable source, System.Collections.IEnumerable target,
        System.Collections.IList changes,
        System.Collections.IList deletions)
    {
        IJobVariable existing;

        var sourceDict = new Dictionary<String, IJobVariable>(StringComparer.OrdinalIgnoreCase);
        var targetDict = new Dictionary<string, IJobVariable>(StringComparer.OrdinalIgnoreCase);

        foreach (IJobVariable variable in source)
        {
            sourceDict.Add(variable.Name, variable);
        }

        foreach (IJobVariable variable in target)
        {
            targetDict.Add(variable.Name, variable);
        }

        foreach (IJobVariable variable in target)
        {
            if (!sourceDict.TryGetValue(variable.Name, out existing))
            {
                changes.Add(variable);
                continue;
            }

            if (!object.Equals(existing.Value, variable.Value))
            {
                changes.Add(variable);
                continue;
            }
        }

        // Entries present in both collections with equal values appear in neither list.
        foreach (IJobVariable variable in source)
        {
            if (!targetDict.TryGetValue(variable.Name, out existing))
            {
                deletions.Add(variable);
            }
        }
    }

    /// <summary>
    /// String and any unlisted type accept every value. For the typed cases, null or empty text
    /// returns false, although TrySet stores empty text as a null value.
    /// </summary>
    public static bool ValidForType(JobVariableType variableType, string value)
    {
        switch (variableType)
        {
            case JobVariableType.Boolean:
                var boolValue = false;
                return TryParseBoolean(value, out boolValue);

            case JobVariableType.Date:
                var dateValue = new DateTime();
                return TryParseDate(value, out dateValue);

            case JobVariableType.DateTime:
                var dateTimeValue = new DateTime();
                return TryParseDateTime(value, out dateTimeValue);

            case JobVariableType.Decimal:
                decimal decValue = 0;
                return decimal.TryParse(value, out decValue);

            case JobVariableType.Integer:
                var intValue = 0;
                return int.TryParse(value, out intValue);

            case JobVariableType.Time:
                var timeValue = new DateTime();
                return TryParseTime(value, out timeValue);
        }

        return true;
    }
}
