// Stand-in for the XtraReports report engine: resolves binding paths ("Job.Group.Name",
// "Steps.StepNumber", calculated fields) against the row being printed, and evaluates the small
// expressions of calculated fields and formatting rules ("[A] + [B]", "[A.B]=false").

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;

namespace DevExpress.XtraReports.UI
{
    /// <summary>
    /// The row being printed at one level (report or detail report), with the levels above it.
    /// </summary>
    internal sealed class RowContext
    {
        private readonly RowContext parent;
        private readonly string dataMember;
        private readonly List<CalculatedField> fields;

        public RowContext(RowContext parent, string dataMember, IEnumerable<CalculatedField> fields, object row)
        {
            this.parent = parent;
            this.dataMember = dataMember;
            this.fields = fields.ToList();
            Row = row;
        }

        public object Row { get; private set; }

        public RowContext For(object row)
        {
            return new RowContext(parent, dataMember, fields, row);
        }

        /// <summary>
        /// A path prefixed with this level's data member, or naming a member of this row, is read
        /// from this row; any other path from the master rows.
        /// </summary>
        public object Resolve(string path)
        {
            if (!string.IsNullOrEmpty(dataMember) && path.StartsWith(dataMember + ".", StringComparison.OrdinalIgnoreCase))
            {
                return FromRow(path.Substring(dataMember.Length + 1));
            }
            string first = path.Split('.')[0];
            if (parent == null || Field(first) != null || (Row != null && Property(Row.GetType(), first) != null))
            {
                return FromRow(path);
            }
            return parent.Resolve(path);
        }

        private CalculatedField Field(string name)
        {
            return fields.FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        private object FromRow(string path)
        {
            string[] parts = path.Split('.');
            CalculatedField field = Field(parts[0]);
            object value = field == null ? Member(Row, parts[0]) : Calculate(field);
            for (int i = 1; i < parts.Length; i++)
            {
                value = Member(value, parts[i]);
            }
            return value;
        }

        private object Calculate(CalculatedField field)
        {
            object value = ReportExpression.Evaluate(field.Expression, this);
            return value != null && field.FieldType == FieldType.Int32 ? Convert.ToInt32(value, CultureInfo.InvariantCulture) : value;
        }

        private static object Member(object target, string name)
        {
            PropertyInfo property = target == null ? null : Property(target.GetType(), name);
            return property == null ? null : property.GetValue(target, null);
        }

        private static PropertyInfo Property(Type type, string name)
        {
            for (Type t = type; t != null; t = t.BaseType)
            {
                PropertyInfo property = t.GetProperties(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly)
                    .FirstOrDefault(p => p.Name == name && p.GetIndexParameters().Length == 0);
                if (property != null)
                {
                    return property;
                }
            }
            return null;
        }
    }

    /// <summary>
    /// Evaluates [path] terms, true/false, numbers and 'text' joined by +, = and &lt;&gt;. A null term
    /// makes a sum null and a comparison false.
    /// </summary>
    internal static class ReportExpression
    {
        /// <summary>
        /// DevExpress expressions also accept other operators (such as -, *, And, Or) and functions
        /// such as Iif, but this evaluator reads only +, = and &lt;&gt;. Any text after the first
        /// sum that is not = or &lt;&gt; is ignored. A word that is neither true, false nor a
        /// number, such as a function name, makes decimal.Parse throw.
        /// </summary>
        public static object Evaluate(string expression, RowContext context)
        {
            int position = 0;
            object left = Sum(expression, ref position, context);
            Skip(expression, ref position);
            bool negate = string.CompareOrdinal(expression, position, "<>", 0, 2) == 0;
            if (negate || (position < expression.Length && expression[position] == '='))
            {
                position += negate ? 2 : 1;
                object right = Sum(expression, ref position, context);
                return left != null && right != null && Same(left, right) != negate;
            }
            return left;
        }

        private static object Sum(string text, ref int position, RowContext context)
        {
            object value = Term(text, ref position, context);
            Skip(text, ref position);
            while (position < text.Length && text[position] == '+')
            {
                position++;
                object right = Term(text, ref position, context);
                Skip(text, ref position);
                if (value == null || right == null)
                {
                    value = null;
                }
                else if (value is string || right is string)
                {
                    value = string.Concat(value, right);
                }
                else
                {
                    value = Convert.ToDecimal(value, CultureInfo.InvariantCulture) + Convert.ToDecimal(right, CultureInfo.InvariantCulture);
                }
            }
            return value;
        }

        private static object Term(string text, ref int position, RowContext context)
        {
            Skip(text, ref position);
            char open = text[position];
            if (open == '[' || open == '\'')
            {
                int end = text.IndexOf(open == '[' ? ']' : '\'', position + 1);
                string inner = text.Substring(position + 1, end - position - 1);
                position = end + 1;
                return open == '[' ? context.Resolve(inner) : inner;
            }
            int start = position;
            while (position < text.Length && (char.IsLetterOrDigit(text[position]) || text[position] == '.'))
            {
                position++;
            }
            string word = text.Substring(start, position - start);
            bool flag;
            return bool.TryParse(word, out flag) ? (object)flag : decimal.Parse(word, CultureInfo.InvariantCulture);
        }

        private static void Skip(string text, ref int position)
        {
            while (position < text.Length && char.IsWhiteSpace(text[position]))
            {
                position++;
            }
        }

        private static bool Same(object a, object b)
        {
            if (IsNumber(a) && IsNumber(b))
            {
                return Convert.ToDecimal(a, CultureInfo.InvariantCulture) == Convert.ToDecimal(b, CultureInfo.InvariantCulture);
            }
            return Equals(a, b);
        }

        private static bool IsNumber(object value)
        {
            TypeCode code = Convert.GetTypeCode(value);
            return code >= TypeCode.SByte && code <= TypeCode.Decimal;
        }
    }
}
