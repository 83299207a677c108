// Stands in for DevExpress: filter criteria (DevExpress.Data.Filtering), parsed and evaluated by NCalc.
using System.Reflection;
using System.Text;

namespace DevExpress.Data.Filtering
{
    public class CriteriaOperator
    {
        readonly string text;

        protected CriteriaOperator(string text) { this.text = text; }

        /// <summary>
        /// The parameters are ignored in this stub, unlike DevExpress, which puts them in place of
        /// the ? marks in the criteria.
        /// </summary>
        public static CriteriaOperator Parse(string criteria, params object[] parameters)
        {
            if (string.IsNullOrWhiteSpace(criteria)) return null;
            var result = new CriteriaOperator(criteria);
            var expression = new NCalc.Expression(result.ToNCalc());
            // Bad syntax throws FormatException in this stub, whereas DevExpress throws its own
            // CriteriaParserException.
            if (expression.HasErrors()) throw new FormatException(expression.Error?.Message ?? "Invalid criteria: " + criteria);
            return result;
        }

        public static CriteriaOperator Or(params CriteriaOperator[] operands) => Group(" Or ", operands);

        public static CriteriaOperator And(params CriteriaOperator[] operands) => Group(" And ", operands);

        static CriteriaOperator Group(string op, CriteriaOperator[] operands)
        {
            var parts = operands.Where(o => o is not null).Select(o => "(" + o + ")").ToArray();
            return parts.Length == 0 ? null : new CriteriaOperator(string.Join(op, parts));
        }

        public static string ToString(CriteriaOperator criteria) => criteria?.ToString() ?? string.Empty;

        public override string ToString() => text;

        protected static string Literal(object value) => value switch
        {
            null => "null",
            string s => "'" + s.Replace("'", "''") + "'",
            bool b => b ? "True" : "False",
            IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture),
            _ => Literal(value.ToString())
        };

        // Maps the criteria syntax to NCalc's: '' escapes in strings, And/Or/Not/True/False keywords; operators and [names] are NCalc's too.
        internal string ToNCalc()
        {
            var sb = new StringBuilder();
            for (int i = 0; i < text.Length;)
            {
                char c = text[i];
                if (c == '\'')
                {
                    sb.Append('\'');
                    for (i++; i < text.Length; i++)
                    {
                        if (text[i] == '\'' && i + 1 < text.Length && text[i + 1] == '\'') { sb.Append("\\'"); i++; }
                        else if (text[i] == '\'') break;
                        else if (text[i] == '\\') sb.Append("\\\\");
                        else sb.Append(text[i]);
                    }
                    sb.Append('\'');
                    i++;
                }
                else if (c == '[')
                {
                    int end = text.IndexOf(']', i);
                    if (end < 0) end = text.Length - 1;
                    sb.Append(text, i, end - i + 1);
                    i = end + 1;
                }
                else if (char.IsLetter(c) || c == '_')
                {
                    int start = i;
                    while (i < text.Length && (char.IsLetterOrDigit(text[i]) || text[i] == '_')) i++;
                    string word = text.Substring(start, i - start);
                    switch (word.ToLowerInvariant())
                    {
                        case "and": case "or": case "not": case "true": case "false":
                            sb.Append(word.ToLowerInvariant()); break;
                        default:
                            sb.Append(word); break;
                    }
                }
                else { sb.Append(c); i++; }
            }
            return sb.ToString();
        }
    }

    public class BinaryOperator : CriteriaOperator
    {
        public BinaryOperator(string propertyName, object value) : base("[" + propertyName + "] = " + Literal(value)) { }
    }
}

namespace DevExpress.Data.Filtering.Helpers
{
    public class EvaluatorContextDescriptorDefault
    {
        /// <summary>
        /// The type is ignored in this stub, and values are read from each object by reflection
        /// when the criteria are evaluated; DevExpress takes the properties from the given type.
        /// </summary>
        public EvaluatorContextDescriptorDefault(Type type) { }

        internal object GetPropertyValue(object source, string path)
        {
            foreach (var name in path.Split('.'))
            {
                if (source is null) return null;
                if (source is System.Data.DataRowView row) { source = row[name]; continue; }
                var t = source.GetType();
                var property = t.GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase)
                    ?? throw new ArgumentException("No property " + name + " on " + t.Name);
                source = property.GetValue(source);
                if (source is DBNull) source = null;
            }
            return source;
        }
    }

    public class ExpressionEvaluator
    {
        readonly EvaluatorContextDescriptorDefault descriptor;
        readonly CriteriaOperator criteria;

        public ExpressionEvaluator(EvaluatorContextDescriptorDefault descriptor, CriteriaOperator criteria)
        {
            this.descriptor = descriptor;
            this.criteria = criteria;
        }

        public object Evaluate(object theObject)
        {
            if (criteria is null) return null;
            var expression = new NCalc.Expression(criteria.ToNCalc());
            expression.EvaluateParameter += (name, args) => args.Result = descriptor.GetPropertyValue(theObject, name);
            return expression.Evaluate();
        }

        public bool Fit(object theObject) => criteria is null || Evaluate(theObject) is true;
    }
}
