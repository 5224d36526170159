using System;
using System.Windows.Forms;
using System.Drawing;

/// <summary>
/// Класс для вывода информации в RichTextBox
/// </summary>
public class RichTextLogWriter
{
    /// <summary>
    /// This must be set before any write. The parameterless constructor leaves it null, and the
    /// write methods then throw.
    /// </summary>
    public RichTextBox RichText;

    /// <summary>
    /// Запись строки в RichTextBox
    /// </summary>
    /// <param name="Text">Выводимый текст</param>
    public void RichTextWriteLine(string Text)
    {
        // This overload does not set a font, so the text uses whatever SelectionFont is current.
        RichText.SelectionAlignment = HorizontalAlignment.Left;
        RichText.AppendText(Text + Environment.NewLine);
    }


    /// <summary>
    /// Запись строки в RichTextBox заданным шрифтом
    /// </summary>
    /// <param name="Text">Выводимый текст</param>
    public void RichTextWriteLine(string Text, Font Font)
    {
        RichText.SelectionFont = Font;
        RichText.SelectionAlignment = HorizontalAlignment.Left;
        RichText.AppendText(Text + Environment.NewLine);
    }

    public void RichTextWriteLine(string Text, Font Font, HorizontalAlignment Alignment)
    {
        RichText.SelectionFont = Font;
        RichText.SelectionAlignment = Alignment;
        RichText.AppendText(Text + Environment.NewLine);
    }

    /// <summary>
    /// The writer keeps a reference to the caller's control and does not own it.
    /// </summary>
    public RichTextLogWriter(RichTextBox RichTextBoxControl)
    {
        RichText = RichTextBoxControl;
    }

    public RichTextLogWriter()
    {
    }
}
