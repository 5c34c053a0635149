// Expression evaluation of the stand-in engine: numbers, "strings", identifiers (variables/fields), + - * /,
// comparisons (= <> < <= > >=), And/Or/Not, parentheses and calls of the application's functions.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace ReportEngine
{
	public sealed class ExpressionEvaluator
	{
		private readonly string _text;
		private readonly IDictionary<string, string> _values;
		private readonly Func<string, object[], object> _functions;
		private int _pos;

		/// <summary>functions: the application's functions by name (null result: unknown function).</summary>
		public ExpressionEvaluator(string text, IDictionary<string, string> values, Func<string, object[], object> functions = null)
		{
			_text = text ?? string.Empty;
			_values = values;
			_functions = functions;
		}

		/// <summary>Evaluates the whole text; throws FormatException with a message on a syntax error or unknown name.</summary>
		public object Evaluate()
		{
			object result = Or();
			Skip();
			if (_pos < _text.Length) throw new FormatException("Unexpected '" + _text.Substring(_pos) + "'.");
			return result;
		}

		private void Skip() { while (_pos < _text.Length && char.IsWhiteSpace(_text[_pos])) _pos++; }

		private bool Take(string token)
		{
			Skip();
			if (string.Compare(_text, _pos, token, 0, token.Length, StringComparison.OrdinalIgnoreCase) != 0) return false;
			if (char.IsLetter(token[0]) && _pos + token.Length < _text.Length && char.IsLetterOrDigit(_text[_pos + token.Length])) return false;
			_pos += token.Length;
			return true;
		}

		private object Or()
		{
			object left = And();
			while (Take("Or")) { object right = And(); left = ToBool(left) || ToBool(right); }
			return left;
		}

		private object And()
		{
			object left = Compare();
			while (Take("And")) { object right = Compare(); left = ToBool(left) && ToBool(right); }
			return left;
		}

		private object Compare()
		{
			object left = Sum();
			foreach (var op in new[] { "<>", "<=", ">=", "=", "<", ">" })
			{
				if (!Take(op)) continue;
				object right = Sum();
				int c = left is double a && right is double b ? a.CompareTo(b) : string.Compare(ToText(left), ToText(right), StringComparison.Ordinal);
				return op switch { "<>" => c != 0, "<=" => c <= 0, ">=" => c >= 0, "=" => c == 0, "<" => c < 0, _ => c > 0 };
			}
			return left;
		}

		private object Sum()
		{
			object left = Product();
			while (true)
			{
				if (Take("+")) { object r = Product(); left = left is double a && r is double b ? a + b : (object)(ToText(left) + ToText(r)); }
				else if (Take("-")) left = ToNumber(left) - ToNumber(Product());
				else return left;
			}
		}

		private object Product()
		{
			object left = Unary();
			while (true)
			{
				if (Take("*")) left = ToNumber(left) * ToNumber(Unary());
				else if (Take("/")) left = ToNumber(left) / ToNumber(Unary());
				else return left;
			}
		}

		private object Unary()
		{
			if (Take("-")) return -ToNumber(Unary());
			if (Take("Not")) return !ToBool(Unary());
			return Primary();
		}

		private object Primary()
		{
			Skip();
			if (_pos >= _text.Length) throw new FormatException("Unexpected end of expression.");
			char c = _text[_pos];
			if (Take("("))
			{
				object inner = Or();
				if (!Take(")")) throw new FormatException("Missing ')'.");
				return inner;
			}
			if (c == '"')
			{
				int end = _text.IndexOf('"', _pos + 1);
				if (end < 0) throw new FormatException("Missing closing quote.");
				string s = _text.Substring(_pos + 1, end - _pos - 1);
				_pos = end + 1;
				return s;
			}
			int start = _pos;
			if (char.IsDigit(c))
			{
				while (_pos < _text.Length && (char.IsDigit(_text[_pos]) || _text[_pos] == '.')) _pos++;
				return double.Parse(_text.Substring(start, _pos - start), CultureInfo.InvariantCulture);
			}
			while (_pos < _text.Length && (char.IsLetterOrDigit(_text[_pos]) || _text[_pos] == '.' || _text[_pos] == '_' || _text[_pos] == '@')) _pos++;
			string name = _text.Substring(start, _pos - start);
			if (name.Length == 0) throw new FormatException("Unexpected '" + c + "'.");
			if (Take("(")) return Call(name);
			if (name.Equals("True", StringComparison.OrdinalIgnoreCase)) return true;
			if (name.Equals("False", StringComparison.OrdinalIgnoreCase)) return false;
			if (!_values.TryGetValue(name, out string value)) throw new FormatException("Unknown identifier '" + name + "'.");
			return double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? d : (object)value;
		}

		private object Call(string name)
		{
			var args = new List<object>();
			if (!Take(")"))
				do args.Add(Or()); while (Take(","));
			else return Result(name, args);
			if (!Take(")")) throw new FormatException("Missing ')'.");
			return Result(name, args);
		}

		private object Result(string name, List<object> args)
		{
			object result = _functions?.Invoke(name, args.ToArray()) ?? throw new FormatException("Unknown function '" + name + "'.");
			return result is bool || result is string ? result : result is IConvertible && !(result is DateTime) ? Convert.ToDouble(result, CultureInfo.InvariantCulture) : (object)result.ToString();
		}

		private static double ToNumber(object o) => o is double d ? d : o is bool b ? (b ? 1 : 0)
			: double.TryParse(ToText(o), NumberStyles.Float, CultureInfo.InvariantCulture, out double v) ? v : throw new FormatException("'" + o + "' is no number.");
		private static bool ToBool(object o) => o is bool b ? b : ToNumber(o) != 0;
		private static string ToText(object o) => o is double d ? d.ToString(CultureInfo.InvariantCulture) : o is bool b ? (b ? "True" : "False") : (string)o;
	}
}
