// Stands in for the native CodeBase xBase engine (c4dll): dBase key/filter expressions (expr4).
using System;
using System.Collections.Generic;
using System.Globalization;

public static partial class CodeBase
{
	/// <summary>A date value of an expression, kept as its DTOS text (yyyymmdd, blank when empty).</summary>
	sealed class DateVal
	{
		public readonly string S;
		public DateVal(string s) { S = s; }
		public override string ToString() => S;
	}

	/// <summary>Where an expression is evaluated: a table, a record buffer and its record number.</summary>
	sealed class ExprContext
	{
		public DbfTable Table;
		public byte[] Buf;
		public int Rec;
	}

	/// <summary>Unknown field or function in an expression.</summary>
	sealed class ExprException : Exception
	{
		public readonly int Code;
		public ExprException(string msg, int code) : base(msg) { Code = code; }
	}

	/// <summary>An xBase expression compiled against a table: fields, literals, + - * /, comparisons,
	/// .AND./.OR./.NOT., $, and the functions the keys of the data use.</summary>
	sealed class Expr
	{
		public readonly string Text;
		readonly Func<ExprContext, object> eval;
		readonly string src;
		readonly DbfTable table;
		int pos;

		public Expr(string text, DbfTable t)
		{
			Text = text;
			src = text;
			table = t;
			eval = ParseOr();
			Space();
			if (pos < src.Length) throw new ExprException("unexpected '" + src.Substring(pos) + "' in " + text, -400);
		}

		public object Eval(ExprContext c) => eval(c);

		public bool IsTrue(ExprContext c) => eval(c) is bool b && b;

		void Space() { while (pos < src.Length && char.IsWhiteSpace(src[pos])) pos++; }

		bool Eat(string tok)
		{
			Space();
			if (string.Compare(src, pos, tok, 0, tok.Length, StringComparison.OrdinalIgnoreCase) != 0) return false;
			pos += tok.Length;
			return true;
		}

		Func<ExprContext, object> ParseOr()
		{
			var l = ParseAnd();
			while (Eat(".OR."))
			{
				var a = l; var b = ParseAnd();
				l = c => (bool)a(c) || (bool)b(c);
			}
			return l;
		}

		Func<ExprContext, object> ParseAnd()
		{
			var l = ParseNot();
			while (Eat(".AND."))
			{
				var a = l; var b = ParseNot();
				l = c => (bool)a(c) && (bool)b(c);
			}
			return l;
		}

		Func<ExprContext, object> ParseNot()
		{
			if (Eat(".NOT.") || (Peek('!') && !PeekAt(1, '=') && Eat("!"))) { var a = ParseNot(); return c => !(bool)a(c); }
			return ParseCompare();
		}

		bool Peek(char ch) { Space(); return pos < src.Length && src[pos] == ch; }
		bool PeekAt(int k, char ch) => pos + k < src.Length && src[pos + k] == ch;

		Func<ExprContext, object> ParseCompare()
		{
			var l = ParseAdd();
			foreach (string op in new[] { "==", "<>", "!=", "<=", ">=", "=", "#", "<", ">", "$" })
			{
				if (!Eat(op)) continue;
				var a = l; var b = ParseAdd();
				if (op == "$") return c => Convert.ToString(b(c)).Contains(Convert.ToString(a(c)));
				return c => Compare(op, a(c), b(c));
			}
			return l;
		}

		static bool Compare(string op, object x, object y)
		{
			int r;
			if (x is double dx) r = dx.CompareTo(Convert.ToDouble(y));
			else if (x is bool bx) r = bx.CompareTo((bool)y);
			else
			{
				string sx = x.ToString(), sy = y.ToString();
				// xBase "=" on text: equal when the left side starts with the right side
				if (op != "==" && sx.Length > sy.Length) sx = sx.Substring(0, sy.Length);
				r = string.CompareOrdinal(sx, sy);
			}
			switch (op)
			{
				case "==": case "=": return r == 0;
				case "<>": case "!=": case "#": return r != 0;
				case "<": return r < 0;
				case ">": return r > 0;
				case "<=": return r <= 0;
				default: return r >= 0;
			}
		}

		Func<ExprContext, object> ParseAdd()
		{
			var l = ParseMul();
			while (true)
			{
				bool plus = Eat("+");
				if (!plus && !(Peek('-') && !PeekAt(1, '>') && Eat("-"))) return l;
				var a = l; var b = ParseMul();
				l = c => Add(a(c), b(c), plus);
			}
		}

		static object Add(object x, object y, bool plus)
		{
			if (x is string sx) return plus ? sx + y : sx.TrimEnd() + y + new string(' ', sx.Length - sx.TrimEnd().Length);
			if (x is DateVal dv)
			{
				if (y is DateVal dy) return (double)(ToDate(dv.S) - ToDate(dy.S)).Days;
				double n = (double)y;
				return new DateVal(ToDate(dv.S).AddDays(plus ? n : -n).ToString("yyyyMMdd"));
			}
			return plus ? (double)x + (double)y : (double)x - (double)y;
		}

		Func<ExprContext, object> ParseMul()
		{
			var l = ParseUnary();
			while (true)
			{
				bool mul = Eat("*");
				if (!mul && !Eat("/")) return l;
				var a = l; var b = ParseUnary();
				l = c => mul ? (double)a(c) * (double)b(c) : (double)a(c) / (double)b(c);
			}
		}

		Func<ExprContext, object> ParseUnary()
		{
			if (Peek('-') && Eat("-")) { var a = ParseUnary(); return c => -(double)a(c); }
			return ParsePrimary();
		}

		Func<ExprContext, object> ParsePrimary()
		{
			Space();
			if (pos >= src.Length) throw new ExprException("expression ends early: " + Text, -400);
			char ch = src[pos];
			if (ch == '(') { pos++; var e = ParseOr(); Expect(')'); return e; }
			if (ch == '"' || ch == '\'')
			{
				int end = src.IndexOf(ch, pos + 1);
				if (end < 0) throw new ExprException("open string in " + Text, -400);
				string s = src.Substring(pos + 1, end - pos - 1);
				pos = end + 1;
				return c => s;
			}
			if (char.IsDigit(ch) || ch == '.' && pos + 1 < src.Length && char.IsDigit(src[pos + 1]))
			{
				int start = pos;
				while (pos < src.Length && (char.IsDigit(src[pos]) || src[pos] == '.' && pos + 1 < src.Length && char.IsDigit(src[pos + 1]))) pos++;
				double d = double.Parse(src.Substring(start, pos - start), CultureInfo.InvariantCulture);
				return c => d;
			}
			if (Eat(".T.")) return c => true;
			if (Eat(".F.")) return c => false;
			int s0 = pos;
			while (pos < src.Length && (char.IsLetterOrDigit(src[pos]) || src[pos] == '_')) pos++;
			string name = src.Substring(s0, pos - s0).ToUpperInvariant();
			if (name.Length == 0) throw new ExprException("unexpected '" + ch + "' in " + Text, -400);
			// The alias before -> is dropped and the field name after it is looked up in this
			// expression's own table. CodeBase, like dBase, resolves ALIAS->FIELD in the data file
			// that the alias names.
			if (Eat("->")) return ParsePrimary();
			if (Peek('('))
			{
				pos++;
				var args = new List<Func<ExprContext, object>>();
				if (!Peek(')')) do args.Add(ParseOr()); while (Eat(","));
				Expect(')');
				return Function(name, args);
			}
			DbfField f = table.Field(name);
			if (f == null) throw new ExprException("unknown field " + name + " in " + Text, e4fieldName);
			DbfTable t = table;
			switch (f.Type)
			{
				case 'N': case 'F': return c => Num(t.GetString(c.Buf, f));
				case 'D': return c => new DateVal(t.GetString(c.Buf, f));
				case 'L': return c => "TtYy".IndexOf((char)c.Buf[f.Offset]) >= 0;
				case 'M': return c => t.ReadMemo(t.MemoBlockOf(c.Buf, f));
				default: return c => t.GetString(c.Buf, f);
			}
		}

		void Expect(char ch)
		{
			if (!Peek(ch)) throw new ExprException("'" + ch + "' missing in " + Text, -400);
			pos++;
		}

		Func<ExprContext, object> Function(string name, List<Func<ExprContext, object>> a)
		{
			Func<ExprContext, int, object> arg = (c, i) => a[i](c);
			Func<ExprContext, int, int, int> num = (c, i, def) => a.Count > i ? (int)Math.Round((double)a[i](c)) : def;
			switch (name)
			{
				case "UPPER": return c => ((string)arg(c, 0)).ToUpperInvariant();
				case "DTOS": return c => ((DateVal)arg(c, 0)).S;
				case "STR": return c => Str((double)arg(c, 0), num(c, 1, 10), num(c, 2, 0));
				case "STRZERO": return c => StrZero((double)arg(c, 0), num(c, 1, 10), num(c, 2, 0));
				case "SUBSTR":
					return c =>
					{
						string s = (string)arg(c, 0);
						int start = Math.Max(1, num(c, 1, 1)) - 1;
						if (start >= s.Length) return "";
						return s.Substring(start, Math.Max(0, Math.Min(num(c, 2, s.Length), s.Length - start)));
					};
				case "LEFT": return c => { string s = (string)arg(c, 0); return s.Substring(0, Math.Max(0, Math.Min(num(c, 1, 0), s.Length))); };
				case "IIF": return c => (bool)arg(c, 0) ? arg(c, 1) : arg(c, 2);
				case "VAL": return c => Num((string)arg(c, 0));
				case "RECNO": return c => (double)c.Rec;
				case "DESCEND":
					return c =>
					{
						object v = arg(c, 0);
						if (v is double d) return -d;
						if (v is DateVal dv) return -(double)(ToDate(dv.S) - new DateTime(1, 1, 1)).Days;
						char[] s = ((string)v).ToCharArray();
						for (int i = 0; i < s.Length; i++) s[i] = (char)((256 - (s[i] & 0xFF)) & 0xFF);
						return new string(s);
					};
				case "FABTRIM": return c => FabTrim((string)arg(c, 0));
				// This stub knows only the functions listed above. Other xBase functions that
				// CodeBase expressions accept, such as TRIM, DTOC or DATE, throw here.
				default: throw new ExprException("unknown function " + name + " in " + Text, -420);
			}
		}

		/// <summary>HIS function: removes - / + # * . ~ , and blanks, and pads with blanks to the former length.</summary>
		internal static string FabTrim(string s)
		{
			var sb = new System.Text.StringBuilder(s.Length);
			foreach (char ch in s) if ("-/+#*.~, ".IndexOf(ch) < 0) sb.Append(ch);
			return sb.ToString().PadRight(s.Length);
		}

		internal static double Num(string s)
		{
			s = s.Trim();
			int end = 0;
			while (end < s.Length && (char.IsDigit(s[end]) || s[end] == '.' || (end == 0 && (s[0] == '-' || s[0] == '+')))) end++;
			double d;
			return double.TryParse(s.Substring(0, end), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0;
		}

		/// <summary>xBase STR: right-aligned in len characters with dec decimals, asterisks when it does not fit.</summary>
		internal static string Str(double v, int len, int dec)
		{
			string s = Math.Round(v, dec, MidpointRounding.AwayFromZero).ToString("F" + dec, CultureInfo.InvariantCulture);
			return s.Length > len ? new string('*', len) : s.PadLeft(len);
		}

		internal static string StrZero(double v, int len, int dec)
		{
			string s = Str(Math.Abs(v), len, dec);
			if (s[0] == '*') return s;
			s = s.Replace(' ', '0');
			return v < 0 ? "-" + s.Substring(1) : s;
		}

		internal static DateTime ToDate(string s)
		{
			DateTime d;
			return DateTime.TryParseExact(s, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out d) ? d : DateTime.MinValue;
		}
	}
}
