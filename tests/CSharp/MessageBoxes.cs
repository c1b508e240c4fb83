using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Enterprise.Tests
{
  /// <summary>
  /// Answers the modal message boxes (and other dialogs) that a job shows, so that a test can drive the
  /// program's own form: a WinForms timer, ticking in the modal loop, closes each open dialog with the
  /// next answer and keeps its text.
  /// </summary>
  public sealed class MessageBoxes : IDisposable
  {
    private readonly Timer timer = new Timer { Interval = 50 };
    private readonly Queue<DialogResult> answers;
    public readonly List<string> Texts = new List<string>();

    public MessageBoxes(params DialogResult[] answers)
    {
      this.answers = new Queue<DialogResult>(answers);
      timer.Tick += (s, e) => CloseDialogs();
      timer.Start();
    }

    private void CloseDialogs()
    {
      foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
      {
        if (!form.Modal) continue;
        Texts.Add(TextOf(form));
        form.DialogResult = answers.Count > 0 ? answers.Dequeue() : DialogResult.OK;
      }
    }

    private static string TextOf(Form form)
    {
      FieldInfo field = form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
      return field != null ? (string)field.GetValue(form) : form.Text;
    }

    public void Dispose()
    {
      timer.Stop();
      timer.Dispose();
    }
  }
}
