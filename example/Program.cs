using System;
using System.Windows.Forms;

/// <summary>
/// The example program: one window with the controls of the four libraries and two buttons that
/// open the error and feature request dialogs. The XML file named on the command line fills the
/// tree.
/// </summary>
static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        Application.EnableVisualStyles();
        Application.Run(new MainForm(args.Length > 0 ? args[0] : null));
    }
}

class MainForm : Form
{
    private ErrorHandler.ErrorHandler Handler = new ErrorHandler.ErrorHandler { SoftwareVersion = "1.0" };

    public MainForm(string xmlPath)
    {
        Text = "Example";
        garsavo.XmlTreeview tree = new garsavo.XmlTreeview { Dock = DockStyle.Fill };
        Button errorButton = new Button { Text = "Report an error", Dock = DockStyle.Bottom };
        Button featureButton = new Button { Text = "Request a feature", Dock = DockStyle.Bottom };
        errorButton.Click += delegate
        {
            try
            {
                throw new InvalidOperationException("An example error.");
            }
            catch (Exception ex)
            {
                if (Handler.NewError(ex, true)) Close();
            }
        };
        featureButton.Click += delegate { Handler.NewFeatureRequest(Handler.SoftwareVersion); };
        Controls.Add(tree);
        Controls.Add(new FileSelectionTextBox.FolderTextBox { Dock = DockStyle.Top });
        Controls.Add(new FileSelectionTextBox.FileTextbox { Dock = DockStyle.Top });
        Controls.Add(featureButton);
        Controls.Add(errorButton);
        if (xmlPath != null) tree.LoadXml(xmlPath);
    }
}
