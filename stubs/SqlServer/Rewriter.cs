// Stand-in for Microsoft SQL Server: rewrites one T-SQL query, DML statement or expression into SQLite text.
// It edits the statement's own text where T-SQL and SQLite differ (names of tables in other databases, temp
// tables, functions, CAST, `+`, TOP, `alias = expr`) and builds UPDATE/DELETE … FROM anew.
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public sealed class Rewriter : TSqlFragmentVisitor
{
    public sealed class Hint { public SqlType Type; public string TypeText; public bool Anonymous; }

    readonly Session s; readonly Frame f; readonly string text;
    readonly List<(int pos, int len, string with)> edits = new();

    Rewriter(Session session, Frame frame) { s = session; f = frame; text = frame.Text; }

    void Edit(int pos, int len, string with) => edits.Add((pos, len, with));
    void Replace(TSqlFragment x, string with) => Edit(x.StartOffset, x.FragmentLength, with);
    static int End(TSqlFragment x) => x.StartOffset + x.FragmentLength;

    string Render(int start, int end)
    {
        var sb = new StringBuilder(); int pos = start;
        foreach (var e in edits.Where(e => e.pos >= start && e.pos + e.len <= end).Select((e, i) => (e, i)).OrderBy(x => x.e.pos).ThenBy(x => x.e.len == 0 ? 0 : 1).ThenByDescending(x => x.e.len).ThenBy(x => x.i))
        {
            if (e.e.pos < pos) continue;
            sb.Append(text, pos, e.e.pos - pos).Append(e.e.with); pos = e.e.pos + e.e.len;
        }
        return sb.Append(text, pos, end - pos).ToString();
    }
    string Render(TSqlFragment x) => x == null ? "" : Render(x.StartOffset, End(x)).Trim().TrimEnd(';');

    // ---------------------------------------------------------------- entry points

    public static string Expression(Session s, TSqlFragment e, Frame f)
    {
        var rw = new Rewriter(s, f); e.Accept(rw);
        var sql = rw.Render(e);
        return e is ExistsPredicate && !sql.StartsWith("exists", StringComparison.OrdinalIgnoreCase) ? "EXISTS " + sql : sql;
    }

    public static QuerySpecification FirstSpec(QueryExpression q) => q switch
    {
        QuerySpecification qs => qs, BinaryQueryExpression b => FirstSpec(b.FirstQueryExpression), QueryParenthesisExpression p => FirstSpec(p.QueryExpression), _ => null
    };

    public static string Query(Session s, SelectStatement sel, Frame f, out List<Hint> hints)
    {
        var rw = new Rewriter(s, f); sel.Accept(rw);
        if (sel.Into != null)
        {
            int into = f.Text.LastIndexOf("into", sel.Into.StartOffset, StringComparison.OrdinalIgnoreCase);
            rw.Edit(into, End(sel.Into) - into, " ");
        }
        hints = Hints(FirstSpec(sel.QueryExpression), f);
        return rw.Render(sel);
    }

    public static string Insert(Session s, InsertStatement ins, Frame f, out string target)
    {
        var spec = ins.InsertSpecification;
        var rw = new Rewriter(s, f); spec.Accept(rw);
        target = rw.TargetName(spec.Target);
        var cols = spec.Columns.Count == 0 ? "" : " (" + string.Join(", ", spec.Columns.Select(c => Session.Q(c.MultiPartIdentifier.Identifiers.Last().Value))) + ")";
        string source = spec.InsertSource switch
        {
            ValuesInsertSource v when v.IsDefaultValues => "DEFAULT VALUES",
            ValuesInsertSource v => rw.Render(v),
            SelectInsertSource sel => rw.Render(sel.Select),
            _ => throw new SqlError(40000, "INSERT … EXEC is not supported by the stand-in")
        };
        return $"INSERT INTO {target}{cols} {source}";
    }

    /// <summary>The table in FROM that an UPDATE/DELETE target names (by alias or table name), if any.</summary>
    static TableReferenceWithAlias FindTarget(TableReference target, FromClause from)
    {
        if (from == null || target is not NamedTableReference t || t.SchemaObject.SchemaIdentifier != null) return null;
        var name = t.SchemaObject.BaseIdentifier.Value;
        var all = new List<TableReferenceWithAlias>();
        void Walk(TableReference r)
        {
            switch (r)
            {
                case NamedTableReference n: all.Add(n); break;
                case VariableTableReference v: all.Add(v); break;
                case JoinTableReference j: Walk(j.FirstTableReference); Walk(j.SecondTableReference); break;
                case JoinParenthesisTableReference p: Walk(p.Join); break;
            }
        }
        foreach (var r in from.TableReferences) Walk(r);
        return all.FirstOrDefault(n => n.Alias != null && n.Alias.Value.Equals(name, StringComparison.OrdinalIgnoreCase))
            ?? all.OfType<NamedTableReference>().FirstOrDefault(n => n.Alias == null && n.SchemaObject.BaseIdentifier.Value.Equals(name, StringComparison.OrdinalIgnoreCase));
    }

    string TargetName(TableReference target) => target switch
    {
        NamedTableReference n => s.TableName(n.SchemaObject),
        VariableTableReference v => "temp." + Session.Q(v.Variable.Name),
        _ => throw new SqlError(40000, "UPDATE/DELETE target not supported by the stand-in")
    };

    public static string Update(Session s, UpdateSpecification u, Frame f, out string real)
    {
        var rw = new Rewriter(s, f); u.Accept(rw);
        var cols = new List<string>(); var vals = new List<string>();
        foreach (var c in u.SetClauses)
        {
            if (c is not AssignmentSetClause a || a.Column == null) throw new SqlError(40000, "UPDATE … SET @variable is not supported by the stand-in");
            var col = Session.Q(a.Column.MultiPartIdentifier.Identifiers.Last().Value);
            var value = rw.Render(a.NewValue);
            cols.Add(col);
            vals.Add(a.AssignmentKind switch
            {
                AssignmentKind.Equals => value, AssignmentKind.AddEquals => $"tadd({col}, {value})",
                AssignmentKind.SubtractEquals => $"{col} - ({value})", AssignmentKind.MultiplyEquals => $"{col} * ({value})", _ => $"{col} / ({value})"
            });
        }
        var where = u.WhereClause?.SearchCondition == null ? null : rw.Render(u.WhereClause.SearchCondition);
        var match = FindTarget(u.Target, u.FromClause);
        real = rw.TargetName(match ?? u.Target);
        if (u.FromClause == null)
            return $"UPDATE {real} SET {string.Join(", ", cols.Select((c, i) => c + " = " + vals[i]))}" + (where == null ? "" : " WHERE " + where);
        var from = rw.Render(u.FromClause);
        var set = $"({string.Join(", ", cols)}) = (SELECT {string.Join(", ", vals)} {from}";
        if (match != null)
        {
            var corr = Session.Q(match.Alias?.Value ?? ((NamedTableReference)match).SchemaObject.BaseIdentifier.Value);
            return $"UPDATE {real} AS __u SET {set} WHERE {(where == null ? "" : "(" + where + ") AND ")}{corr}.rowid = __u.rowid) WHERE __u.rowid IN (SELECT {corr}.rowid {from}{(where == null ? "" : " WHERE " + where)})";
        }
        return $"UPDATE {real} SET {set}{(where == null ? "" : " WHERE " + where)}) WHERE EXISTS (SELECT 1 {from}{(where == null ? "" : " WHERE " + where)})";
    }

    public static string Delete(Session s, DeleteSpecification d, Frame f, out string real)
    {
        var rw = new Rewriter(s, f); d.Accept(rw);
        var where = d.WhereClause?.SearchCondition == null ? null : rw.Render(d.WhereClause.SearchCondition);
        var match = FindTarget(d.Target, d.FromClause);
        real = rw.TargetName(match ?? d.Target);
        if (d.FromClause == null) return $"DELETE FROM {real}" + (where == null ? "" : " WHERE " + where);
        var from = rw.Render(d.FromClause);
        if (match != null)
        {
            var corr = Session.Q(match.Alias?.Value ?? ((NamedTableReference)match).SchemaObject.BaseIdentifier.Value);
            return $"DELETE FROM {real} WHERE rowid IN (SELECT {corr}.rowid {from}{(where == null ? "" : " WHERE " + where)})";
        }
        return $"DELETE FROM {real} WHERE EXISTS (SELECT 1 {from}{(where == null ? "" : " WHERE " + where)})";
    }

    // ---------------------------------------------------------------- result column types

    static List<Hint> Hints(QuerySpecification q, Frame f)
    {
        if (q == null) return null;
        var list = new List<Hint>();
        foreach (var e in q.SelectElements)
        {
            if (e is SelectStarExpression) break;
            var h = new Hint();
            if (e is SelectScalarExpression se)
            {
                var x = se.Expression; while (x is ParenthesisExpression p) x = p.Expression;
                h.TypeText = x switch
                {
                    CastCall c => Session.TypeText(c.DataType), ConvertCall c => Session.TypeText(c.DataType), TryCastCall c => Session.TypeText(c.DataType),
                    IntegerLiteral => "int", StringLiteral sl => $"varchar({Math.Max(1, sl.Value.Length)})",
                    NumericLiteral n => $"decimal({Math.Max(n.Value.Replace(".", "").Length, 1)},{(n.Value.Contains('.') ? n.Value.Length - n.Value.IndexOf('.') - 1 : 0)})",
                    VariableReference v when f.Vars.TryGetValue(v.Name, out var var) && var.Type != null => TypeName(var.Type),
                    FunctionCall fc when fc.FunctionName.Value.Equals("count", StringComparison.OrdinalIgnoreCase) => "int",
                    FunctionCall fc when fc.FunctionName.Value.Equals("getdate", StringComparison.OrdinalIgnoreCase) => "datetime",
                    _ => null
                };
                if (h.TypeText != null) h.Type = SqlType.Parse(h.TypeText);
                h.Anonymous = se.ColumnName == null && x is not ColumnReferenceExpression;
            }
            list.Add(h);
        }
        return list;
    }

    static string TypeName(SqlType t) => t.Name switch
    {
        "decimal" => $"decimal({t.Precision},{t.Scale})", "varchar" or "nvarchar" => t.Length == int.MaxValue ? t.Name + "(max)" : $"{t.Name}({t.Length})", _ => t.Name
    };

    // ---------------------------------------------------------------- the edits

    public override void ExplicitVisit(NamedTableReference n)
    {
        var alias = n.Alias?.Value ?? n.SchemaObject.BaseIdentifier.Value;
        var o = n.SchemaObject;
        var table = f.TriggerTables != null && o.SchemaIdentifier == null && f.TriggerTables.TryGetValue(o.BaseIdentifier.Value, out var t) ? t : s.TableName(o);
        Replace(n, table + " AS " + Session.Q(alias));
    }

    public override void ExplicitVisit(VariableTableReference v)
        => Replace(v, "temp." + Session.Q(v.Variable.Name) + " AS " + Session.Q(v.Alias?.Value ?? v.Variable.Name));

    public override void ExplicitVisit(ColumnReferenceExpression c)
    {
        var ids = c.MultiPartIdentifier?.Identifiers;
        if (ids == null || ids.Count < 2) { base.ExplicitVisit(c); return; }
        Replace(c, string.Join(".", ids.Skip(Math.Max(0, ids.Count - 2)).Select(i => Session.Q(i.Value))));
    }

    static readonly Dictionary<string, string> Renamed = new(StringComparer.OrdinalIgnoreCase)
    {
        ["isnull"] = "ifnull", ["len"] = "t_len", ["charindex"] = "t_charindex", ["substring"] = "substr", ["getdate"] = "t_getdate",
        ["year"] = "t_year", ["month"] = "t_month", ["day"] = "t_day", ["object_id"] = "t_object_id", ["db_name"] = "t_db_name",
        ["space"] = "t_space", ["replicate"] = "t_replicate", ["str"] = "t_str", ["round"] = "t_round", ["isnumeric"] = "t_isnumeric",
        ["newid"] = "t_newid", ["dateadd"] = "t_dateadd", ["datediff"] = "t_datediff", ["ceiling"] = "ceil", ["power"] = "pow",
        ["datalength"] = "length", ["objectproperty"] = "t_objectproperty", ["user_name"] = "t_user_name", ["suser_sname"] = "t_user_name", ["left"] = "t_left", ["right"] = "t_right",
    };

    public override void ExplicitVisit(FunctionCall fc)
    {
        var name = fc.FunctionName.Value;
        if (fc.CallTarget is MultiPartIdentifierCallTarget t)
        {
            var ids = t.MultiPartIdentifier.Identifiers;
            var udf = s.FunctionName(ids.Count >= 2 ? ids[0].Value : null, name)
                ?? throw new SqlError(4121, $"Cannot find either column \"{ids[^1].Value}\" or the user-defined function or aggregate \"{ids[^1].Value}.{name}\", or the name is ambiguous.");
            Edit(t.StartOffset, End(fc.FunctionName) - t.StartOffset, udf);
        }
        else if (name.Equals("scope_identity", StringComparison.OrdinalIgnoreCase)) { Replace(fc, "@__scopeidentity"); return; }
        else if (Renamed.TryGetValue(name, out var to)) Replace(fc.FunctionName, to);
        if (name.ToLowerInvariant() is "dateadd" or "datediff" && fc.Parameters.Count > 0 && fc.Parameters[0] is ColumnReferenceExpression part)
        {
            Replace(part, Session.Lit(part.MultiPartIdentifier.Identifiers[0].Value));
            foreach (var p in fc.Parameters.Skip(1)) p.Accept(this);
            return;
        }
        foreach (var p in fc.Parameters) p.Accept(this);
        fc.OverClause?.Accept(this);
    }

    public override void ExplicitVisit(LeftFunctionCall l) { Edit(l.StartOffset, 4, "t_left"); foreach (var p in l.Parameters) p.Accept(this); }
    public override void ExplicitVisit(RightFunctionCall r) { Edit(r.StartOffset, 5, "t_right"); foreach (var p in r.Parameters) p.Accept(this); }

    void Cast(TSqlFragment whole, ScalarExpression value, DataTypeReference type)
    {
        Edit(whole.StartOffset, value.StartOffset - whole.StartOffset, "t_cast(");
        Edit(End(value), End(whole) - End(value), ", " + Session.Lit(Session.TypeText(type)) + ")");
        value.Accept(this);
    }
    public override void ExplicitVisit(CastCall c) => Cast(c, c.Parameter, c.DataType);
    public override void ExplicitVisit(TryCastCall c) => Cast(c, c.Parameter, c.DataType);
    public override void ExplicitVisit(ConvertCall c) => Cast(c, c.Parameter, c.DataType);

    public override void ExplicitVisit(BinaryExpression b)
    {
        if (b.BinaryExpressionType == BinaryExpressionType.Add)
        {
            int a = End(b.FirstExpression), op = text.IndexOf('+', a);
            Edit(b.FirstExpression.StartOffset, 0, "tadd(");
            Edit(op, 1, ",");
            Edit(End(b.SecondExpression), 0, ")");
        }
        base.ExplicitVisit(b);
    }

    public override void ExplicitVisit(StringLiteral l) { if (l.IsNational) Replace(l, Session.Lit(l.Value)); }
    public override void ExplicitVisit(BinaryLiteral l) => Replace(l, "X'" + l.Value[2..] + (l.Value.Length % 2 == 1 ? "0" : "") + "'");
    public override void ExplicitVisit(GlobalVariableExpression g) => Replace(g, "@__" + g.Name.TrimStart('@').ToLowerInvariant());
    public override void ExplicitVisit(VariableReference v) => Replace(v, v.Name.ToLowerInvariant());
    /// <summary>
    /// CURRENT_USER, SESSION_USER, SYSTEM_USER and USER all give the fixed text 'dbo' here, whereas
    /// SQL Server returns the name of the current user or login.
    /// </summary>
    public override void ExplicitVisit(ParameterlessCall p)
        => Replace(p, p.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? "t_getdate()" : "'dbo'");

    readonly List<BooleanComparisonExpression> outerJoins = new();

    /// <summary>`a *= b` (and `b =* a`): the table of b is LEFT JOINed on that condition instead of listed in FROM.</summary>
    public override void ExplicitVisit(BooleanComparisonExpression b)
    {
        base.ExplicitVisit(b);
        // A literal compares as SQL Server's case-insensitive collation does, whatever the other side is.
        foreach (var side in new[] { b.FirstExpression, b.SecondExpression })
            if (side is StringLiteral) Edit(End(side), 0, " COLLATE TSQL");
        if (b.ComparisonType is not (BooleanComparisonType.LeftOuterJoin or BooleanComparisonType.RightOuterJoin)) return;
        outerJoins.Add(b);
        Replace(b, "1=1");
    }

    void OldOuterJoins(QuerySpecification q, int firstJoin)
    {
        var refs = q.FromClause?.TableReferences;
        if (refs == null || outerJoins.Count <= firstJoin) return;
        foreach (var b in outerJoins.Skip(firstJoin).ToList())
        {
            bool left = b.ComparisonType == BooleanComparisonType.LeftOuterJoin;
            var optional = (left ? b.SecondExpression : b.FirstExpression) as ColumnReferenceExpression;
            var qualifier = optional?.MultiPartIdentifier.Count >= 2 ? optional.MultiPartIdentifier[optional.MultiPartIdentifier.Count - 2].Value : null;
            var table = refs.OfType<NamedTableReference>().FirstOrDefault(n => (n.Alias?.Value ?? n.SchemaObject.BaseIdentifier.Value).Equals(qualifier, StringComparison.OrdinalIgnoreCase));
            if (table == null) continue;
            int i = refs.IndexOf(table);
            int from = i > 0 ? text.LastIndexOf(',', table.StartOffset) : table.StartOffset;
            int to = i > 0 ? End(table) : text.IndexOf(',', End(table)) + 1;
            var alias = table.Alias?.Value ?? table.SchemaObject.BaseIdentifier.Value;
            var cond = Render(b.FirstExpression) + " = " + Render(b.SecondExpression);
            Edit(from, to - from, "");
            Edit(End(refs[^1]), 0, $" LEFT JOIN {s.TableName(table.SchemaObject)} AS {Session.Q(alias)} ON {cond}");
        }
    }

    public override void ExplicitVisit(QuerySpecification q)
    {
        int firstJoin = outerJoins.Count;
        base.ExplicitVisit(q);
        OldOuterJoins(q, firstJoin);
        if (q.TopRowFilter == null) return;
        // TOP n WITH TIES would also return rows that tie with the last one in SQL Server, but
        // here it becomes a plain LIMIT n. TOP n PERCENT would return that share of the rows in
        // SQL Server, but here the TOP clause is dropped with no LIMIT, so every row comes back.
        var limit = q.TopRowFilter.Percent ? null : Render(q.TopRowFilter.Expression);
        Replace(q.TopRowFilter, "");
        if (limit != null) Edit(End(q), 0, " LIMIT " + limit);
    }

    public override void ExplicitVisit(SelectScalarExpression e)
    {
        if (e.ColumnName != null && e.ColumnName.StartOffset < e.Expression.StartOffset)
        {
            Edit(e.StartOffset, e.Expression.StartOffset - e.StartOffset, "");
            Edit(End(e), 0, " AS " + Session.Q(e.ColumnName.Value));
        }
        e.Expression.Accept(this);
        if (e.ColumnName != null && e.ColumnName.StartOffset > e.Expression.StartOffset && e.ColumnName.ValueExpression == null)
            Replace(e.ColumnName, Session.Q(e.ColumnName.Value));
    }

    public override void ExplicitVisit(SelectSetVariable v)
    {
        Edit(v.StartOffset, v.Expression.StartOffset - v.StartOffset, "");
        v.Expression.Accept(this);
    }
}
