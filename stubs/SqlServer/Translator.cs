// The T-SQL the project sends, rewritten for PostgreSQL: EXEC of a procedure becomes a call of the
// PostgreSQL function of that name (named arguments with =>), N'..' literals lose the N, the dbo.
// schema goes, and the @names of an sp_executesql statement become $1, $2, ... A batch's leading
// DECLARE @v type SET @v = literal pairs put the literal in place of @v, BEGIN, COMMIT and ROLLBACK
// TRAN[SACTION] become transaction statements of their own, and SELECT TOP n ... becomes ... LIMIT n.
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

static class Translator
{
    static readonly Regex Exec = new(@"^\s*EXEC(UTE)?\s+(?<name>[\[\]\w\.]+)\s*(?<args>.*?)\s*;?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
    static readonly Regex NamedArg = new(@"^@(?<name>\w+)\s*=\s*(?<value>.*)$", RegexOptions.Singleline);
    static readonly Regex Variable = new(@"^\s*DECLARE\s+(?<name>@\w+)\s+\w+(\s*\(\s*\w+\s*\))?\s+SET\s+\k<name>\s*=\s*(?<value>N?'(?:[^']|'')*'|[-+\w\.]+)\s*;?", RegexOptions.IgnoreCase);
    static readonly Regex Transaction = new(@"\G(?<verb>BEGIN|COMMIT|ROLLBACK)\s+TRAN(SACTION)?\b", RegexOptions.IgnoreCase);
    static readonly Regex Top = new(@"^\s*SELECT\s+TOP\s*\(?\s*(?<count>\d+)\s*\)?\s+(?<rest>.*?)[\s;]*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
    static readonly Regex ParseOnlySetting = new(@"^\s*SET\s+PARSEONLY\s+(?<value>ON|OFF)[\s;]*$", RegexOptions.IgnoreCase);

    /// <summary>ON or OFF for a batch that is SET PARSEONLY ON|OFF, else null.</summary>
    public static bool? ParseOnly(string sql)
    {
        var setting = ParseOnlySetting.Match(sql);
        return setting.Success ? string.Equals(setting.Groups["value"].Value, "ON", StringComparison.OrdinalIgnoreCase) : null;
    }

    public static string Name(string name) => Regex.Replace(name.Replace("[", "").Replace("]", ""), @"^dbo\.", "", RegexOptions.IgnoreCase);

    public static string Batch(string sql)
    {
        for (var variable = Variable.Match(sql); variable.Success; variable = Variable.Match(sql))
            sql = Regex.Replace(sql[variable.Length..], Regex.Escape(variable.Groups["name"].Value) + @"\b", variable.Groups["value"].Value.Replace("$", "$$"), RegexOptions.IgnoreCase);
        var exec = Exec.Match(sql);
        if (!exec.Success)
        {
            string statements = Regex.Replace(Rewrite(sql, null), @"^[\s;]+|(?<=;)[\s;]+", " ").Trim();
            var top = Top.Match(statements);
            return top.Success && !statements.Contains(';') ? $"SELECT {top.Groups["rest"].Value} LIMIT {top.Groups["count"].Value}" : statements;
        }
        var args = SplitArguments(exec.Groups["args"].Value).Select(arg =>
        {
            var named = NamedArg.Match(arg);
            return named.Success
                ? $"\"{named.Groups["name"].Value.ToLowerInvariant()}\" => {Rewrite(named.Groups["value"].Value, null)}"
                : Rewrite(arg, null);
        });
        return $"SELECT * FROM {Name(exec.Groups["name"].Value)}({string.Join(", ", args)})";
    }

    public static string Statement(string sql, IList<string> parameterNames) => Rewrite(sql, parameterNames);

    /// <summary>Splits at the commas that stand outside quotes and brackets.</summary>
    static IEnumerable<string> SplitArguments(string args)
    {
        var current = new StringBuilder();
        bool quoted = false;
        int depth = 0;
        foreach (char c in args)
        {
            if (c == '\'') quoted = !quoted;
            else if (!quoted && c == '(') depth++;
            else if (!quoted && c == ')') depth--;
            else if (!quoted && depth == 0 && c == ',')
            {
                yield return current.ToString().Trim();
                current.Clear();
                continue;
            }
            current.Append(c);
        }
        if (current.ToString().Trim().Length > 0) yield return current.ToString().Trim();
    }

    /// <summary>Rewrites the text outside string literals.</summary>
    static string Rewrite(string sql, IList<string> parameterNames)
    {
        var result = new StringBuilder();
        int i = 0;
        while (i < sql.Length)
        {
            char c = sql[i];
            if (c == '\'')
            {
                int end = i + 1;
                while (end < sql.Length && !(sql[end] == '\'' && (end + 1 >= sql.Length || sql[end + 1] != '\''))) end += sql[end] == '\'' ? 2 : 1;
                result.Append(sql, i, Math.Min(end + 1, sql.Length) - i);
                i = end + 1;
            }
            else if ((c == 'N' || c == 'n') && i + 1 < sql.Length && sql[i + 1] == '\'' && (i == 0 || !char.IsLetterOrDigit(sql[i - 1]))) i++;
            else if (c == '@' && parameterNames != null)
            {
                int end = i + 1;
                while (end < sql.Length && (char.IsLetterOrDigit(sql[end]) || sql[end] == '_')) end++;
                string name = sql[i..end];
                int index = parameterNames.ToList().FindIndex(p => string.Equals(p, name, StringComparison.OrdinalIgnoreCase));
                result.Append(index >= 0 ? "$" + (index + 1) : name);
                i = end;
            }
            else if ((c == 'd' || c == 'D') && string.Compare(sql, i, "dbo.", 0, 4, StringComparison.OrdinalIgnoreCase) == 0 && (i == 0 || !char.IsLetterOrDigit(sql[i - 1]))) i += 4;
            else if ((i == 0 || !char.IsLetterOrDigit(sql[i - 1])) && Transaction.Match(sql, i) is { Success: true } transaction)
            {
                result.Append(';').Append(transaction.Groups["verb"].Value.ToUpperInvariant()).Append(';');
                i += transaction.Length;
            }
            else { result.Append(c); i++; }
        }
        return result.ToString();
    }
}
