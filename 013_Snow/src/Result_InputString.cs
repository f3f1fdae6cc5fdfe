/*
 * Prompts for a line of text. Typed non-blank text ends the prompt with status OK and the string,
 * a right click ends it with None, and losing focus stops the result and turns typed input off.
 */
namespace Snow
{
    internal class Result_InputString : ToolBase
    {
        private PromptInputString operating;
        private string text;

        public Result_InputString(PromptInputString op, string t)
        {
            this.operating = op;
            this.text = t;
        }

        public override bool Initialization()
        {
            Doc.SetMouseString3(this.text);
            Doc.SetCursor(1);
            Doc.isAcceptInput = true;
            return true;
        }

        public override void LMouseDown(System.Drawing.Point pt)
        {
        }

        public override void RMouseDown(System.Drawing.Point pt)
        {
            this.operating.my_Status = PromptStatus.None;
            Doc.Operate = null;
        }

        public override void LoseFocus()
        {
            this.operating.Stop();
            Doc.isAcceptInput = false;
        }

        public override void InputString(string txt)
        {
            if (!string.IsNullOrWhiteSpace(txt))
            {
                this.operating.my_Status = PromptStatus.OK;
                this.operating.my_StringResult = txt;
            }
            // Blank or whitespace text still ends the prompt, with the status left untouched.
            Doc.Operate = null;
        }

        internal override void Coomad(int v)
        {
            // The integer is cast straight to PromptStatus without checking that it names a
            // member.
            this.operating.my_Status = (PromptStatus)v;
        }
    }
}
