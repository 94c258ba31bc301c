/*
 * Compiles an arithmetic formula into postfix code once, then evaluates it as often as needed
 * against values the caller supplies. Tokenize splits the text into numbers, names and operator
 * characters. The nested Builder parses those tokens by recursive descent, emitting postfix
 * operations and collecting each distinct name. GetResult runs the code on a value stack.
 * SetFormula must come before GetResult, because the instance keeps the compiled code and names
 * between calls; GetFormulaParam only tokenizes and touches no instance state.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Globalization;

namespace CustomFormula
{
    /// <summary>
    /// Fee formulas: numbers, names, + - * / and parentheses, e.g. "({人工费}+直接费)*1.05".
    /// A name is "{...}" or a run of characters up to a space, an operator or "{"; it may not
    /// start with a digit.
    /// </summary>
    public class FormulaParser
    {
        // Postfix code: double = number, int = index into m_Names, char = operator ('n' = negate).
        private ArrayList m_Code;
        /// <summary>
        /// Each int in m_Code is an index into this array, and the values passed to GetResult use
        /// the same positions.
        /// </summary>
        private string[] m_Names;

        /// <summary>
        /// Parses the formula and returns its distinct names in order of first use; GetResult takes
        /// their values in that order. Returns null for a blank or invalid formula.
        /// </summary>
        public string[] SetFormula(string formula)
        {
            // Clearing first means a failed parse leaves no earlier formula behind, so GetResult
            // then returns 0.
            m_Code = null;
            m_Names = null;
            ArrayList tokens = Tokenize(formula);
            if (tokens == null || tokens.Count == 0)
            {
                return null;
            }
            Builder b = new Builder(tokens);
            // The position check rejects leftover tokens: for "a b", Expr parses "a" and stops at
            // Pos 1 of 2, so the whole formula fails.
            if (!b.Expr() || b.Pos != tokens.Count)
            {
                return null;
            }
            m_Code = b.Code;
            m_Names = (string[])b.Names.ToArray(typeof(string));
            return m_Names;
        }

        /// <summary>Evaluates with values given in SetFormula's name order; 0 when no formula is set.</summary>
        public double GetResult(double[] values)
        {
            if (m_Code == null)
            {
                return 0;
            }
            // Every operation pushes at most one value, so the code length bounds the stack depth.
            double[] stack = new double[m_Code.Count];
            int top = 0;
            foreach (object op in m_Code)
            {
                if (op is double)
                {
                    stack[top++] = (double)op;
                }
                else if (op is int)
                {
                    int i = (int)op;
                    // A null or too-short values array makes the missing names count as 0.
                    stack[top++] = (values != null && i < values.Length) ? values[i] : 0;
                }
                else if ((char)op == 'n')
                {
                    stack[top - 1] = -stack[top - 1];
                }
                else
                {
                    double r = stack[--top];
                    double l = stack[top - 1];
                    switch ((char)op)
                    {
                        case '+': l += r; break;
                        case '-': l -= r; break;
                        case '*': l *= r; break;
                        // This branch handles '/'; dividing by zero follows double rules and gives
                        // infinity or NaN rather than throwing.
                        default: l /= r; break;
                    }
                    stack[top - 1] = l;
                }
            }
            // Valid code leaves exactly one value. For "a-2*b" with values {10, 3}, the code a 2 b
            // * - computes 10 - 6 = 4.
            return stack[0];
        }

        /// <summary>The distinct names in the formula, without a syntax check; never null.</summary>
        public static StringCollection GetFormulaParam(string formula)
        {
            StringCollection names = new StringCollection();
            ArrayList tokens = Tokenize(formula);
            if (tokens != null)
            {
                foreach (object t in tokens)
                {
                    string name = t as string;
                    // Names keep their braces as written, so "{a}" and "a" are listed as two
                    // different names.
                    if (name != null && !names.Contains(name))
                    {
                        names.Add(name);
                    }
                }
            }
            return names;
        }

        // Tokens: double (number), string (name), char (operator). Null on an unclosed "{" or a bad number.
        private static ArrayList Tokenize(string s)
        {
            ArrayList tokens = new ArrayList();
            if (s == null)
            {
                return tokens;
            }
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                int start = i;
                if (char.IsWhiteSpace(c))
                {
                    i++;
                }
                else if ("+-*/()".IndexOf(c) >= 0)
                {
                    tokens.Add(c);
                    i++;
                }
                else if (c == '{')
                {
                    // A braced name ends at the first '}' and keeps both braces in the token;
                    // braces do not nest.
                    i = s.IndexOf('}', i);
                    if (i < 0)
                    {
                        return null;
                    }
                    i++;
                    tokens.Add(s.Substring(start, i - start));
                }
                else if (char.IsDigit(c) || c == '.')
                {
                    // Digits and dots are taken greedily, so "1.2.3" or a lone "." fails to parse
                    // and the whole tokenization returns null.
                    while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.'))
                    {
                        i++;
                    }
                    double v;
                    // The invariant culture fixes '.' as the decimal point. Signs and exponents
                    // are not accepted here, because '+' and '-' are tokenized as operators.
                    if (!double.TryParse(s.Substring(start, i - start), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out v))
                    {
                        return null;
                    }
                    tokens.Add(v);
                }
                else
                {
                    // An unbraced name may contain digits after its first character, so "a1" is
                    // one name; a stray '}' becomes part of the name.
                    while (i < s.Length && !char.IsWhiteSpace(s[i]) && "+-*/(){".IndexOf(s[i]) < 0)
                    {
                        i++;
                    }
                    tokens.Add(s.Substring(start, i - start));
                }
            }
            return tokens;
        }

        // Recursive descent: Expr = Term {(+|-) Term}; Term = Factor {(*|/) Factor};
        // Factor = (+|-) Factor | number | name | ( Expr ).
        private class Builder
        {
            public ArrayList Code = new ArrayList();
            public ArrayList Names = new ArrayList();
            public int Pos;
            private ArrayList m_Tokens;

            public Builder(ArrayList tokens)
            {
                m_Tokens = tokens;
            }

            /// <summary>
            /// The current token is consumed only when it is an operator character listed in ops;
            /// otherwise Pos is left unchanged.
            /// </summary>
            private bool Next(string ops, out char op)
            {
                op = '\0';
                if (Pos < m_Tokens.Count && m_Tokens[Pos] is char && ops.IndexOf((char)m_Tokens[Pos]) >= 0)
                {
                    op = (char)m_Tokens[Pos++];
                    return true;
                }
                return false;
            }

            public bool Expr()
            {
                char op;
                if (!Term())
                {
                    return false;
                }
                while (Next("+-", out op))
                {
                    if (!Term())
                    {
                        return false;
                    }
                    // Emitting each operator after its right operand makes the chain
                    // left-associative: "8-3-2" becomes 8 3 - 2 -, giving 3.
                    Code.Add(op);
                }
                return true;
            }

            private bool Term()
            {
                char op;
                if (!Factor())
                {
                    return false;
                }
                while (Next("*/", out op))
                {
                    if (!Factor())
                    {
                        return false;
                    }
                    Code.Add(op);
                }
                return true;
            }

            private bool Factor()
            {
                char op;
                // Unary signs can repeat. "--a" emits a n n, and a unary '+' emits nothing.
                if (Next("+-", out op))
                {
                    if (!Factor())
                    {
                        return false;
                    }
                    if (op == '-')
                    {
                        Code.Add('n');
                    }
                    return true;
                }
                if (Next("(", out op))
                {
                    // A missing ')' fails the whole parse.
                    return Expr() && Next(")", out op);
                }
                // An operator or the end of input where an operand is expected fails the parse,
                // for example in "2*" or "()".
                if (Pos >= m_Tokens.Count || m_Tokens[Pos] is char)
                {
                    return false;
                }
                object t = m_Tokens[Pos++];
                if (t is double)
                {
                    Code.Add(t);
                    return true;
                }
                // ArrayList.IndexOf compares the strings by value, so a repeated name reuses its
                // index and names stay in order of first use.
                int i = Names.IndexOf(t);
                if (i < 0)
                {
                    i = Names.Add(t);
                }
                Code.Add(i);
                return true;
            }
        }
    }
}
