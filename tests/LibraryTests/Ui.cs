using System;
using System.Reflection;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Test helper: shows controls on a real form and raises their events through their own handlers.
/// </summary>
static class Ui
{
    public static Form Show(params Control[] controls)
    {
        Form form = new Form();
        form.Controls.AddRange(controls);
        form.Show();
        Application.DoEvents();
        return form;
    }

    public static T Find<T>(Control parent, string name) where T : Control
    {
        return (T)parent.Controls.Find(name, true)[0];
    }

    /// <summary>Calls the protected OnXxx method that raises the event.</summary>
    public static void Raise(Control control, string onMethod, EventArgs e)
    {
        control.GetType().GetMethod(onMethod, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null)
            .Invoke(control, new object[] { e });
    }

    public static DragEventArgs Drop(params string[] files)
    {
        return new DragEventArgs(new DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None);
    }

    /// <summary>The error mark that the control's ErrorProvider1 sets on it.</summary>
    public static string ErrorOf(Control control)
    {
        object provider = control.GetType().GetField("ErrorProvider1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(control);
        return ((ErrorProvider)provider).GetError(control);
    }

    /// <summary>
    /// Calls open, which shows a dialog, and runs step on that dialog on a timer tick. A failing
    /// step closes the dialog and is raised once open returns.
    /// </summary>
    public static void WithDialog(Action open, Action<Form> step)
    {
        Exception failure = null;
        Timer timer = new Timer { Interval = 300 };
        timer.Tick += delegate
        {
            timer.Dispose();
            Form dialog = Application.OpenForms[Application.OpenForms.Count - 1];
            try { step(dialog); }
            catch (Exception e) { failure = e; dialog.Close(); }
        };
        timer.Start();
        open();
        if (failure != null) throw new Exception("The step on the dialog failed.", failure);
    }
}
