// Stands in for Microsoft SQL Server for this project's demo site and tests: rewrites the T-SQL
// forms this project sends into SQLite's dialect and splits a batch into its statements.
using System.Text;

namespace SqlServerStandIn;

static class SqlTranslator
{
    /// <summary>
    /// SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n at the end of that same
    /// SELECT (also inside parentheses); + next to a string literal or a string parameter becomes
    /// ||; N'..' loses its N. Brackets, @parameters and the rest pass as they are.
    /// </summary>
    public static List<string> Translate(string tsql, ISet<string> stringParams)
    {
        var t = Lex(tsql);
        for (int i = t.Count - 1; i >= 0; i--)
        {
            if (t[i] == "+")
            {
                int p = Prev(t, i), n = Next(t, i);
                if (p >= 0 && IsString(t[p], stringParams) || n >= 0 && IsString(t[n], stringParams)) t[i] = "||";
                continue;
            }
            if (!Is(t[i], "SELECT")) continue;
            int top = Next(t, i);
            if (top >= 0 && (Is(t[top], "DISTINCT") || Is(t[top], "ALL"))) top = Next(t, top);
            if (top < 0 || !Is(t[top], "TOP")) continue;

            // The count: a number or a parenthesised expression.
            int from = Next(t, top), after = from + 1;
            if (from < 0) continue;
            if (t[from] == "(")
                for (int depth = 0; after <= t.Count; after++)
                {
                    if (t[after - 1] == "(") depth++;
                    else if (t[after - 1] == ")" && --depth == 0) break;
                }
            after = Math.Min(after, t.Count);
            string count = string.Concat(t.GetRange(from, after - from));

            // The end of this SELECT: a closing parenthesis of the enclosing level, ';' or the end.
            int end = after, level = 0;
            for (; end < t.Count; end++)
            {
                if (t[end] == "(") level++;
                else if (t[end] == ")" && level-- == 0) break;
                else if (t[end] == ";" && level == 0) break;
            }
            bool afterLineComment = end > 0 && t[end - 1].StartsWith("--");
            t.Insert(end, (afterLineComment ? "\n" : " ") + "LIMIT " + count);
            t.RemoveRange(top, after - top);
        }

        // Split at top-level ';' and drop empty statements.
        var statements = new List<string>();
        var sb = new StringBuilder();
        int lvl = 0;
        bool blank = true;
        foreach (var tok in t.Append(";"))
        {
            if (tok == "(") lvl++;
            else if (tok == ")") lvl--;
            if (tok == ";" && lvl <= 0)
            {
                if (!blank) statements.Add(sb.ToString().Trim());
                sb.Clear();
                blank = true;
            }
            else
            {
                sb.Append(tok);
                blank &= IsBlank(tok);
            }
        }
        return statements;
    }

    static bool Is(string token, string word) => string.Equals(token, word, StringComparison.OrdinalIgnoreCase);

    static bool IsBlank(string token) => token.Length == 0 || char.IsWhiteSpace(token[0]) || token.StartsWith("--") || token.StartsWith("/*");

    static bool IsString(string token, ISet<string> stringParams) =>
        token.StartsWith('\'') || token.StartsWith('@') && stringParams.Contains(token);

    static int Next(List<string> t, int i)
    {
        while (++i < t.Count) if (!IsBlank(t[i])) return i;
        return -1;
    }

    static int Prev(List<string> t, int i)
    {
        while (--i >= 0) if (!IsBlank(t[i])) return i;
        return -1;
    }

    static bool IsWordChar(char c) => char.IsLetterOrDigit(c) || c is '_' or '@' or '#' or '$' or '.';

    /// <summary>Splits into tokens: blanks, comments, 'strings', [names], "names", words, single characters.</summary>
    static List<string> Lex(string s)
    {
        var tokens = new List<string>();
        int i = 0;
        while (i < s.Length)
        {
            int start = i;
            char c = s[i], next = i + 1 < s.Length ? s[i + 1] : '\0';
            if (char.IsWhiteSpace(c))
                while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
            else if (c == '-' && next == '-')
                while (i < s.Length && s[i] != '\n') i++;
            else if (c == '/' && next == '*')
            {
                int close = s.IndexOf("*/", i + 2, StringComparison.Ordinal);
                i = close < 0 ? s.Length : close + 2;
            }
            else if (c == '\'' || c is 'N' or 'n' && next == '\'')
            {
                if (c != '\'') start = ++i; // N'...' is a plain string to SQLite
                i = Quoted(s, i, '\'');
            }
            else if (c == '[') i = Quoted(s, i, ']');
            else if (c == '"') i = Quoted(s, i, '"');
            else if (IsWordChar(c))
                while (i < s.Length && IsWordChar(s[i])) i++;
            else i++;
            tokens.Add(s[start..i]);
        }
        return tokens;
    }

    /// <summary>Index after the quoted part that starts at i; a doubled closing quote stays inside.</summary>
    static int Quoted(string s, int i, char close)
    {
        for (i++; i < s.Length; i++)
        {
            if (s[i] != close) continue;
            if (i + 1 < s.Length && s[i + 1] == close) { i++; continue; }
            return i + 1;
        }
        return s.Length;
    }
}
