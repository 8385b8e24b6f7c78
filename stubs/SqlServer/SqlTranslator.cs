// Part of the SQL Server stand-in: the little translation from SQL Server's dialect that PostgreSQL
// needs. Statements are handed on as they are, but for SQL Server's NULL order in ORDER BY; the
// schema's DDL gets PostgreSQL's names for SQL Server's types.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Npgsql;

namespace SqlServerStandIn
{
    static class SqlTranslator
    {
        const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.CultureInvariant;

        /// <summary>Applies f to the parts of sql outside string literals and comments.</summary>
        static string OutsideLiterals(string sql, Func<string, string> f)
        {
            var sb = new StringBuilder();
            int code = 0, i = 0;
            while (i < sql.Length)
            {
                int end = -1;
                if (sql[i] == '\'')
                {
                    end = i + 1;
                    while (end < sql.Length && !(sql[end] == '\'' && (end + 1 == sql.Length || sql[end + 1] != '\'')))
                        end += sql[end] == '\'' ? 2 : 1;
                    end = Math.Min(end + 1, sql.Length);
                }
                else if (string.CompareOrdinal(sql, i, "--", 0, 2) == 0)
                {
                    end = sql.IndexOf('\n', i);
                    if (end < 0) end = sql.Length;
                }
                if (end < 0) { i++; continue; }
                sb.Append(f(sql.Substring(code, i - code))).Append(sql, i, end - i);
                code = i = end;
            }
            return sb.Append(f(sql.Substring(code))).ToString();
        }

        /// <summary>How the select list of sql spells the name that PostgreSQL gave back in lower case.</summary>
        public static string SpellingIn(string sql, string lower)
        {
            string found = null;
            Match list = Regex.Match(sql, @"\bselect\b(.*?)\bfrom\b", I | RegexOptions.Singleline);
            OutsideLiterals(list.Success ? list.Groups[1].Value : sql, s =>
            {
                foreach (Match m in Regex.Matches(s, @"\b[A-Za-z_][A-Za-z0-9_]*\b"))
                    if (found == null && m.Value.ToLowerInvariant() == lower) found = m.Value;
                return s;
            });
            return found;
        }

        /// <summary>SQL Server sorts NULLs first in ascending order and last in descending order.</summary>
        public static string NullOrder(string sql) => OutsideLiterals(sql, s =>
            Regex.Replace(s, @"(\border\s+by\s+)([^;)]*)", m => m.Groups[1].Value + string.Join(",",
                m.Groups[2].Value.Split(',').Select(item =>
                {
                    string t = item.TrimEnd();
                    return t + (Regex.IsMatch(t, @"\bdesc$", I) ? " NULLS LAST" : " NULLS FIRST") + item.Substring(t.Length);
                })), I));

        static string Ddl(string s)
        {
            s = Regex.Replace(s, @"\bnvarchar\b", "varchar", I);
            return Regex.Replace(s, @"\bdatetime\b", "timestamp", I);
        }

        /// <summary>Loads a SQL Server DDL script into a fresh schema "dbo".</summary>
        public static void LoadSchema(string file, string connectionString)
        {
            string script = File.ReadAllText(file);
            var names = new List<string>();
            OutsideLiterals(script, s =>
            {
                foreach (Match m in Regex.Matches(s, @"\b[A-Za-z_][A-Za-z0-9_]*\b"))
                    if (m.Value != m.Value.ToUpperInvariant() && m.Value != m.Value.ToLowerInvariant() && !names.Contains(m.Value))
                        names.Add(m.Value);
                return s;
            });

            using var pg = new NpgsqlConnection(connectionString);
            pg.Open();
            using NpgsqlTransaction tx = pg.BeginTransaction();
            using (var cmd = new NpgsqlCommand("DROP SCHEMA IF EXISTS dbo CASCADE; CREATE SCHEMA dbo; SET LOCAL search_path TO dbo, public", pg, tx))
                cmd.ExecuteNonQuery();
            using (var cmd = new NpgsqlCommand(OutsideLiterals(script, Ddl), pg, tx))
                cmd.ExecuteNonQuery();
            // The names are plain identifiers (letters, digits, _): nothing in them needs quoting.
            using (var cmd = new NpgsqlCommand("COMMENT ON SCHEMA dbo IS '" + string.Join(" ", names) + "'", pg, tx))
                cmd.ExecuteNonQuery();
            tx.Commit();
        }
    }
}
