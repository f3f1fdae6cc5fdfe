// Replacement of System.Speech.Synthesis.SpeechSynthesizer (Windows only; Mono has none), called
// members only: each text is spoken by Debian's espeak-ng in its Chinese voice, one process at a
// time. Without espeak-ng the constructor fails, as a missing speech engine does.
using System;
using System.Diagnostics;

namespace System.Speech.Synthesis
{
    public class Prompt
    {
        internal Prompt(string text) { Text = text; }
        internal string Text { get; }
    }

    public class SpeechSynthesizer : IDisposable
    {
        private Process current;

        public SpeechSynthesizer()
        {
            using (var p = Process.Start(new ProcessStartInfo("espeak-ng", "--version") { UseShellExecute = false, RedirectStandardOutput = true }))
                p.WaitForExit();
        }

        /// <summary>Starts speaking and returns at once.</summary>
        public Prompt SpeakAsync(string text)
        {
            var prompt = new Prompt(text ?? "");
            if (prompt.Text.Length > 0)
            {
                var info = new ProcessStartInfo("espeak-ng", "-v cmn") { UseShellExecute = false, RedirectStandardInput = true };
                current = Process.Start(info);
                current.StandardInput.WriteLine(prompt.Text);
                current.StandardInput.Close();
            }
            return prompt;
        }

        /// <summary>Stops what is being spoken.</summary>
        public void SpeakAsyncCancelAll()
        {
            try { if (current != null && !current.HasExited) current.Kill(); } catch (InvalidOperationException) { }
            current = null;
        }

        public void Dispose() => SpeakAsyncCancelAll();
    }
}
