/*
 * Splits a formula string into tokens for a parser: numbers, letter-led names, commas, and the
 * operators and brackets listed in DefaultOprt. ReadNextToken keeps returning the same token until
 * Adopt clears it, so a caller can peek and then consume. Bracket depth is tracked across calls,
 * and any imbalance throws. A number directly followed by a letter is split into the number, an
 * inserted multiply token, and then the name.
 */
using System;

namespace Grand
{
    class TokenReader
    {
        string m_strFormula;
        int m_iPos = 0;
        /// <summary>
        /// Number of open brackets not yet closed.
        /// </summary>
        int m_brack = 0;
        /// <summary>
        /// Set when a number ended at a letter; the next read then returns a multiply token.
        /// </summary>
        bool m_num;
        /// <summary>
        /// The current token; Code NO means no token is pending.
        /// </summary>
        Token m_fast = new Token(CodeType.NO, null);
        /// <summary>
        /// Two-character operators come before their one-character prefixes, so "&lt;=" is not read
        /// as "&lt;". The token code is 1 &lt;&lt; (index + 1), so "(" at index 15 gives 1 &lt;&lt;
        /// 16, and CodeType values must follow this order.
        /// </summary>
        static string[] DefaultOprt = new string[]{
            "<=",
            ">=",
            "!=",
            "==",
            "<",
            ">",
            "+",
            "-",
            "*",
            "/",
            "^",
            "&",
            "|",
            "~",
            "=",
            "(",
            ")",
        };
        public TokenReader(string txt) { this.m_strFormula = txt; this.m_iPos = 0; m_num = false; }
        /// <summary>
        /// Number of characters left from the current position, or 0 at or past the end.
        /// </summary>
        private int Length { get { if (this.m_strFormula.Length <= this.m_iPos) return 0; return this.m_strFormula.Length - this.m_iPos; } }
        private bool StartsWith(string txt)
        {
            if (this.Length < txt.Length) return false;
            int p = this.m_iPos;
            for (int i = 0; i < txt.Length; i++)
            {
                if (txt[i] != this.m_strFormula[p])
                    return false;
                p++;
            }
            return true;
        }
        private bool IsNumber(char ch) { return ('0' <= ch && ch <= '9'); }
        private bool IsLetter(char ch) { return char.IsLetter(ch) || ch == '_'; }
        public void Adopt() { m_fast = new Token(CodeType.NO, null); }
        public Token ReadNextToken()
        {
            // A pending token is returned again until Adopt is called.
            if (m_fast.Code != CodeType.NO)
                return m_fast;
            m_fast = new Token(CodeType.NO, null);
            // Example "2x": the previous read returned "2" and set m_num, so this read returns
            // OperMul without consuming input, and the next read returns "x".
            if (this.m_num)
            {
                m_fast.Code = CodeType.OperMul;
                this.m_num = false;
                return m_fast;
            }

            while (this.m_iPos < m_strFormula.Length && m_strFormula[m_iPos] <= 32) this.m_iPos++;
            if (this.m_iPos >= m_strFormula.Length)
            {
                this.m_fast.Code = CodeType.END;
                // Reaching the end with brackets still open throws.
                if (this.m_brack > 0)
                    throw new Exception("括号数量不对称");
                return this.m_fast;
            }

            if (this.m_strFormula[this.m_iPos] == ',')
            {
                this.m_iPos++;
                this.m_fast.Code = CodeType.SymSEP;
                return this.m_fast;
            }

            if (Extract(ref this.m_fast))
                return this.m_fast;

            for (int i = 0; i < DefaultOprt.Length; i++)
                if (this.StartsWith(DefaultOprt[i]))
                {
                    this.m_iPos += DefaultOprt[i].Length;
                    this.m_fast.Code = (CodeType)(1 << (i + 1));
                    if (this.m_fast.Code == CodeType.SymBO)
                        this.m_brack++;
                    else if (this.m_fast.Code == CodeType.SymBC)
                    {
                        // A closing bracket at depth zero throws.
                        if (this.m_brack == 0)
                            throw new Exception("括号数量不对称");
                        this.m_brack--;
                    }

                    return this.m_fast;
                }

            // The reported position is one-based.
            throw new Exception(string.Format("错误字符，第{0}位\"{1}\"", this.m_iPos + 1, this.m_strFormula[this.m_iPos]));
        }
        /// <summary>
        /// Reads a number or a name starting at the current position. state is 0 at the start of a
        /// name, 1 after a digit, 2 after a letter and 3 after a dot. Names may contain digits. A
        /// number takes at most one dot, only after a digit, and must not end on it, so "1.5"
        /// passes while "3." and "1..2" throw.
        /// </summary>
        private bool Extract(ref Token a_Tok)
        {

            char ch = this.m_strFormula[this.m_iPos];
            CodeType type = 
                (this.IsNumber(ch)
                    ? CodeType.Number
                    : (this.IsLetter(ch)
                        ? CodeType.Letter
                        : CodeType.NO));
            if (type == CodeType.NO) 
                return false;

            bool drop = false;
            int state = (this.IsNumber(ch) ? 1 : 0);
            int i = this.m_iPos + 1;
            while (i < this.m_strFormula.Length)
            {
                ch = this.m_strFormula[i];

                if (this.IsLetter(ch))
                {
                    if (state == 3) throw new Exception(string.Format("错误字符，第{0}位\"{1}\"", i, this.m_strFormula[i - 1]));
                    // A letter ends a number and flags an implied multiply.
                    if (type == CodeType.Number)
                    { this.m_num = true; break; }
                    state = 2;
                }
                else if (this.IsNumber(ch))
                {
                    state = 1;
                }
                else if (ch == '.')
                {
                    if (drop || state != 1 || type != CodeType.Number) throw new Exception(string.Format("错误字符，第{0}位\"{1}\"", i + 1, ch));
                    state = 3; drop = true;
                }
                else break;
                i++;
            }
            if (state == 3)
                throw new Exception(string.Format("错误字符，第{0}位\"{1}\"", i, this.m_strFormula[i - 1]));
            a_Tok.Code = type;
            a_Tok.Value = this.m_strFormula.Substring(this.m_iPos, i - this.m_iPos);
            this.m_iPos = i;
            return true;
        }
    }
}
