using System.Windows.Forms;

namespace Localization.Tests
{
    /// <summary>
    /// A form with designer resources (SampleForm.resx), as a translator's tools find them.
    /// </summary>
    public class SampleForm : Form
    {
        private Button okButton = new Button { Name = "okButton", Text = "OK" };
        private Label nameLabel = new Label { Name = "nameLabel", Text = "Name" };
        private TextBox nameBox = new TextBox { Name = "nameBox", Text = "typed" };
        internal ComboBox sizeBox = new ComboBox { Name = "sizeBox", Items = { "Small" } };

        public SampleForm()
        {
            Text = "Sample";
            Controls.AddRange(new Control[] { okButton, nameLabel, nameBox });
        }
    }

    /// <summary>
    /// A strings class: its string fields are the keys and default texts.
    /// </summary>
    public class SampleStrings
    {
        public static string WELCOME = "Welcome";
    }
}
