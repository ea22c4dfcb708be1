using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Answers the dialogs that a call shows, as a user would: a Windows Forms timer clicks, on each dialog that opens,
/// the button of the next answer, and the titles of the dialogs are returned.
/// </summary>
static class Dialogs
{
    public static List<string> Answering(Action work, params DialogResult[] answers)
    {
        List<string> seen = new List<string>();
        HashSet<Form> answered = new HashSet<Form>();
        Queue<DialogResult> next = new Queue<DialogResult>(answers);
        using (Timer clock = new Timer { Interval = 100 })
        {
            clock.Tick += (sender, e) =>
            {
                foreach (Form shown in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (!shown.Visible || !answered.Add(shown)) continue;
                    seen.Add(shown.Text);
                    DialogResult answer = next.Count > 0 ? next.Dequeue() : DialogResult.Cancel;
                    Button button = Controls(shown).OfType<Button>().FirstOrDefault(b => b.DialogResult == answer || b.Text.Replace("&", "") == answer.ToString());
                    if (button != null) button.PerformClick(); else shown.Close();
                }
            };
            clock.Start();
            work();
        }
        return seen;
    }

    static IEnumerable<Control> Controls(Control parent)
    {
        return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(Controls(c)));
    }
}
