/*
 * Pairs a token's kind with its source text for Exp's parser.
 */
namespace Grand
{
    internal struct Token
    {
        public CodeType Code;
        public string Value;
        public Token(CodeType ty, string txt)
        {
            Code = ty;
            Value = txt;
        }
    }
}
