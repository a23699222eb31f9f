using System;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// Provides static methods for creating tokens that represent statistic or prompt elements in a document. In doc tokens <![CDATA[<</<<BR>>/>>]]> ex. <![CDATA[<<STATISTIC[CNT[V*]]>>]]> or <![CDATA[<<PROMPT[Enter a table name]>>]]>
    /// </summary>
    public static class DocumentTokens
    {
        /// <summary>
        /// Creates a statistic token for a given statistic abbreviation and variable name. A statistic token is a placeholder that represents a
        /// specific statistical calculation or data point in a document.<br></br> Pass tokens to the document to get their value when creating a report from the document.
        /// </summary>
        /// <param name="statisticAbbreviation">The abbreviation of the statistic to be used in the token.</param>
        /// <param name="variableName">The name of the variable to be used in the token.</param>
        /// <param name="extraStatisticInfo">Any additional information to be included in the statistic abbreviation.</param>
        /// <param name="fieldFormat">The format of the placeholder field</param>
        /// <returns>A string representing the statistic token.</returns>
        public static string CreateStatisticToken(
            string statisticAbbreviation,
            string variableName,
            string extraStatisticInfo = null,
            DocumentFieldFormat fieldFormat = null)
        {
            // Extra info is added as a third bracketed part only when non-empty; null and empty
            // are treated alike.
            string extraStat = string.IsNullOrEmpty(extraStatisticInfo) ?
                               string.Empty : ",[" + extraStatisticInfo.EncodeToken() + "]";
            string fieldFormatString = fieldFormat == null ? string.Empty : ",[FORMAT " + fieldFormat.ToFormatString().EncodeToken() + "]";
            // Example: ("CNT", "V*") gives <<STATISTIC[CNT],[V*]>>, and with extra info "x" gives
            // <<STATISTIC[CNT],[V*],[x]>>. A null abbreviation or variable name becomes empty
            // brackets, because EncodeToken returns null and concatenating null adds nothing.
            return "<<STATISTIC[" + statisticAbbreviation.EncodeToken() + "],[" + variableName.EncodeToken() + "]"
                + extraStat + fieldFormatString + ">>";
        }

        /// <summary>
        /// Creates a document token representing a prompt. When you pass the prompt token to a document in a report you'll be prompted for the value while the report is being composed.
        /// </summary>
        /// <param name="prompt">The text of the prompt request displayed to the user</param>
        /// <returns>A string containing the prompt token</returns>
        public static string CreatePromptToken(string prompt)
        {
            // A null prompt yields <<PROMPT[]>>. Any '<' or '>' in the prompt is escaped, so the
            // token text holds no raw angle brackets.
            return "<<PROMPT[" + prompt.EncodeToken() + "]>>";
        }

        /// <summary>
        /// Creates a document token representing a variable value. When you pass the token to a document in a report you'll be replacing it with the value of a variable in the folder from which the report is being composed
        /// </summary>
        /// <param name="variableName">The name of the variable whose value will replace token.</param>
        /// <param name="fieldFormat">The format of the placeholder field that will be filled</param>
        /// <returns>A string containing the variable value token</returns>
        public static string CreateVariableValueToken(string variableName, DocumentFieldFormat fieldFormat = null)
        {
            string fieldFormatString = fieldFormat == null ? string.Empty : ",[FORMAT " + fieldFormat.ToFormatString().EncodeToken() + "]";
            return "<<VALUE[" + variableName.EncodeToken() + "]" + fieldFormatString + ">>";
        }

        /// <summary>
        /// Creates a document token representing a system variable. When you pass the token to a document in a report you'll be replacing it with the value of a system variable.
        /// </summary>
        /// <param name="token">The name of the system variable</param>
        /// <param name="fieldFormat">The format of the placeholder field that will be filled</param>
        /// <returns>A string containing the system token</returns>
        public static string CreateSystemToken(string token, DocumentFieldFormat fieldFormat = null)
        {
            string fieldFormatString = fieldFormat == null ? string.Empty : ",[FORMAT " + fieldFormat.ToFormatString().EncodeToken() + "]";
            return "<<SYSTEM[" + token.EncodeToken() + "]" + fieldFormatString + ">>";
        }

        /// <summary>
        /// Creates a document token representing a view filter content insertion. When you pass the token to a document in a report you'll be replacing it with the message in the corresponding view filter message.
        /// </summary>
        /// <param name="filterPosition">The 1-based index of the view filter</param>
        /// <returns>A string containing the view filter token</returns>
        public static string CreateViewFilterToken(int filterPosition)
        {
            // The position is written without a range check, so keeping it 1-based is up to the
            // caller; 0 yields <<VIEWFILTER[0]>>.
            return $"<<VIEWFILTER[{filterPosition}]>>";
        }

        /// <summary>
        /// Determines whether the specified text is a document token.
        /// </summary>
        /// <param name="text">The text to check.</param>
        /// <returns>
        /// <c>true</c> if the text is a document token; otherwise, <c>false</c>.
        /// </returns>
        public static bool IsDocumentToken(string text)
        {
            // Expects the token body without the leading <<. "STATISTIC[CNT]..." matches and
            // "<<STATISTIC[..." does not. Prefixes are compared ignoring case.
            if (string.IsNullOrEmpty(text))
                return false;

            return text.StartsWith("STATISTIC[",
                        StringComparison.OrdinalIgnoreCase)
                || text.StartsWith("PROMPT[",
                        StringComparison.OrdinalIgnoreCase)
                || text.StartsWith("VALUE[",
                        StringComparison.OrdinalIgnoreCase)
                || text.StartsWith("SYSTEM[",
                        StringComparison.OrdinalIgnoreCase)
                || text.StartsWith("VIEWFILTER[",
                        StringComparison.OrdinalIgnoreCase)
                || text.StartsWith("TEXTFIELD[", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Replaces problematic characters in token text with escape sequences
        /// </summary>
        public static string EncodeToken(this string text)
        {
            // Null and empty are returned unchanged, so a null argument stays null.
            if (string.IsNullOrEmpty(text))
                return text;

            var sb = new System.Text.StringBuilder(text.Length);
            // '<', '>', '[' and ']' are escaped; '&' passes through as written. Example:
            // "a<b" becomes "a&lt;b".
            foreach (char c in text)
            {
                switch (c)
                {
                    case '<':
                        sb.Append("&lt;");
                        break;
                    case '>':
                        sb.Append("&gt;");
                        break;
                    case '[':
                        sb.Append("&lb;");
                        break;
                    case ']':
                        sb.Append("&rb;");
                        break;
                    default:
                        sb.Append(c);
                        break;
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Converts escape sequences back to their original characters
        /// </summary>
        public static string DecodeToken(this string text)
        {
            if (string.IsNullOrEmpty(text))
                return text;

            var sb = new System.Text.StringBuilder(text.Length);
            for (int i = 0; i < text.Length; i++)
            {
                // A '&' in the last position is copied literally, since no sequence can follow it.
                if (text[i] == '&' && i < text.Length - 1)
                {
                    // semi is -1 when no ';' follows. The search starts at the '&' itself, which
                    // is never ';'.
                    int semi = text.IndexOf(';', i);
                    if (semi > i)
                    {
                        var sub = text.Substring(i, semi - i + 1);
                        // Unrecognised sequences such as "&amp;" fall through and only the '&' is
                        // copied; the rest is then read character by character. &lb; and &rb; are
                        // decoded back to square brackets.
                        switch (sub)
                        {
                            case "&lt;":
                                sb.Append('<');
                                // Setting i to the ';' lets the loop increment step past the whole
                                // sequence; continue skips the literal append below.
                                i = semi;
                                continue;
                            case "&gt;":
                                sb.Append('>');
                                i = semi;
                                continue;
                            case "&lb;":
                                sb.Append('[');
                                i = semi;
                                continue;
                            case "&rb;":
                                sb.Append(']');
                                i = semi;
                                continue;
                        }
                    }
                }
                sb.Append(text[i]);
            }
            return sb.ToString();
        }
    }
}
