/*
 * Builds every control in code at fixed pixel positions and then waits for the Register button,
 * which Enter also presses. Each attempt sends the trimmed name and key to AppInfo.Register. A
 * true result closes the dialog with OK; a false one leaves it open and shows the returned answer
 * in red under the fields. Cancel or Escape closes it with DialogResult.Cancel.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

/// <summary>
/// The registration dialog. The name and key go to the licence server (AppInfo.Register); the
/// dialog closes with OK only when the server accepts them, otherwise it shows the server's answer.
/// </summary>
public class cs : Form
{
    private readonly TextBox nameBox = new TextBox();
    private readonly TextBox keyBox = new TextBox();
    private readonly Label answerLabel = new Label();
    private readonly Button registerButton = new Button();
    private readonly Button cancelButton = new Button();

    public cs()
    {
        Text = "Register " + Project.ProductName;
        FormBorderStyle = FormBorderStyle.FixedDialog;
        MaximizeBox = false;
        MinimizeBox = false;
        ShowInTaskbar = false;
        StartPosition = FormStartPosition.CenterParent;
        ClientSize = new Size(380, 150);

        Controls.Add(new Label { Text = "Name:", Location = new Point(12, 15), AutoSize = true });
        nameBox.Name = "nameBox";
        nameBox.SetBounds(80, 12, 288, 20);
        Controls.Add(nameBox);
        Controls.Add(new Label { Text = "Key:", Location = new Point(12, 45), AutoSize = true });
        keyBox.Name = "keyBox";
        keyBox.SetBounds(80, 42, 288, 20);
        Controls.Add(keyBox);
        answerLabel.Name = "answerLabel";
        answerLabel.ForeColor = Color.Firebrick;
        answerLabel.SetBounds(12, 72, 356, 34);
        Controls.Add(answerLabel);

        registerButton.Name = "registerButton";
        registerButton.Text = Localizer.GetString(1727, "Register", new object[0]);
        registerButton.SetBounds(212, 114, 75, 24);
        registerButton.Click += new EventHandler(registerButton_Click);
        Controls.Add(registerButton);
        cancelButton.Text = "Cancel";
        cancelButton.DialogResult = DialogResult.Cancel;
        cancelButton.SetBounds(293, 114, 75, 24);
        Controls.Add(cancelButton);
        // AcceptButton makes Enter run registerButton_Click, and CancelButton makes Escape click
        // Cancel, whose DialogResult closes the form.
        AcceptButton = registerButton;
        CancelButton = cancelButton;
    }

    private void registerButton_Click(object sender, EventArgs e)
    {
        string answer;
        answerLabel.Text = "";
        // Leading and trailing spaces are trimmed from both fields before they are sent; answer is
        // only shown when Register returns false.
        if (AppInfo.Register(nameBox.Text.Trim(), keyBox.Text.Trim(), out answer))
        {
            // On a form shown with ShowDialog, setting DialogResult closes it and returns OK to
            // the caller; the return skips the label update.
            DialogResult = DialogResult.OK;
            return;
        }
        answerLabel.Text = answer;
    }
}
