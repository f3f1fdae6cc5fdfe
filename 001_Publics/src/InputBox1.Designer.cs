using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.CodeDom.Compiler;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Publics
{
        public class InputBox1 : Form { public InputBox1() : base() { InitializeComponent(); TopMost = true; }

	// Form overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		// Required by the Windows Form Designer

		private IContainer components;

		// NOTE: The following procedure is required by the Windows Form Designer
		// It can be modified using the Windows Form Designer.  
		// Do not modify it using the code editor.
		private void InitializeComponent()
		{
			lblPrompt = new Label();
			Input1 = new TextBox();
			Input1.KeyDown += new KeyEventHandler(Input1_KeyDown);
			OK_Button = new Button();
			OK_Button.Click += new EventHandler(OK_Button_Click);
			Cancel_Button = new Button();
			Cancel_Button.Click += new EventHandler(Cancel_Button_Click);
			SuspendLayout();
			// 
			// lblPrompt
			// 
			lblPrompt.FlatStyle = FlatStyle.System;
			lblPrompt.Location = new Point(20, 12);
			lblPrompt.Name = "lblPrompt";
			lblPrompt.Size = new Size(250, 49);
			lblPrompt.TabIndex = 1;
			lblPrompt.Text = "Prompt";
			lblPrompt.TextAlign = ContentAlignment.MiddleLeft;
			// 
			// Input1
			// 
			Input1.Location = new Point(20, 35);
			Input1.Name = "_Input1";
			Input1.Size = new Size(260, 21);
			Input1.TabIndex = 2;
            //
            lblPrompt.ForeColor = Color.Gray;
            lblPrompt.BackColor = SystemColors.ButtonFace;
            lblPrompt.Font = new Font("Microsoft Sans Serif", 9f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            // 
            // OK_Button
            // 
			OK_Button.Location = new Point(60, 65);
			OK_Button.Name = "_OK_Button";
			OK_Button.Size = new Size(70, 23);
			OK_Button.TabIndex = 3;
			OK_Button.Text = "Ok";
			OK_Button.UseVisualStyleBackColor = true;
			// 
			// Cancel_Button
			// 
			Cancel_Button.Location = new Point(170, 65);
			Cancel_Button.Name = "_Cancel_Button";
			Cancel_Button.Size = new Size(70, 23);
			Cancel_Button.TabIndex = 4;
			Cancel_Button.Text = "Cancel";
			Cancel_Button.UseVisualStyleBackColor = true;
			// 
			// InputBox1
			// 
			AutoScaleBaseSize = new Size(6, 14);
			ClientSize = new Size(300, 100);
			Controls.Add(Cancel_Button);
			Controls.Add(OK_Button);
			Controls.Add(Input1);
			Controls.Add(lblPrompt);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "Auto_InputBox1";
			Text = "Auto_InputBox1";
			ResumeLayout(false);
			PerformLayout();
		}

		private Label lblPrompt;
		private TextBox Input1;

		private Button OK_Button;

		private Button Cancel_Button;

		private void Input1_KeyDown(object Sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return) {
				OK_Button_Click(Sender, e);
			}
			else if ((IntegerType.FromObject(e.KeyCode) == (int)Keys.Escape)) {
				Cancel_Button_Click(Sender, e);
			}
		}

		private void OK_Button_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.OK;
			Close();
		}

		private void Cancel_Button_Click(object sender, EventArgs e)
		{
			Input1.Text = string.Empty;
			Close();
		}

		// Only OK keeps the text; the title bar's close box empties it, as Cancel and Escape do.
		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			if (DialogResult != DialogResult.OK) Input1.Text = string.Empty;
			base.OnFormClosing(e);
		}

		// To show this input box with Ok and Cancel buttons.
		public static string ShowInputBox(int Left, int Top, string Title, string Prompt, string DefaultResponse)
		{
            var ofrm = new InputBox1();
            if ((Title.Trim() != string.Empty))
            {
                ofrm.Text = Title;
            }
            if ((Prompt.Trim() != string.Empty))
            {
                ofrm.lblPrompt.Text = Prompt;
            }
            if ((DefaultResponse.Trim() != string.Empty))
            {
                ofrm.Input1.Text = DefaultResponse;
            }
            ofrm.StartPosition = FormStartPosition.Manual;
            ofrm.Left = Left;
            ofrm.Top = Top;
            ofrm.ShowDialog();
            return Conversions.ToString(ofrm.Input1.Text);
		}

		public static string ShowInputBox(FormStartPosition Position, string Title, string Prompt, string DefaultResponse)
		{
            var ofrm = new InputBox1();
            ofrm.StartPosition = Position;
            if ((Title.Trim() != string.Empty))
            {
                ofrm.Text = Title;
            }
            if ((Prompt.Trim() != string.Empty))
            {
                ofrm.lblPrompt.Text = Prompt;
            }
            if ((DefaultResponse.Trim() != string.Empty))
            {
                ofrm.Input1.Text = DefaultResponse;
            }
            ofrm.ShowDialog();
            return Conversions.ToString(ofrm.Input1.Text);
		}

		public static string ShowInputBox()
		{
            return ShowInputBox(FormStartPosition.CenterScreen, string.Empty, string.Empty, string.Empty);
        }

		public static string ShowInputBox(string Title)
		{
            return ShowInputBox(FormStartPosition.CenterScreen, Title, string.Empty, string.Empty);
        }

		public static string ShowInputBox(string Title, string Prompt)
		{
            return ShowInputBox(FormStartPosition.CenterScreen, Title, Prompt, string.Empty);
        }

		public static string ShowInputBox(string Title, string Prompt, string DefaultResponse)
		{
            return ShowInputBox(FormStartPosition.CenterScreen, Title, Prompt, DefaultResponse);
        }
    }
}
