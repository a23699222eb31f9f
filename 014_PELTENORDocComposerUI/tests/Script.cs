using System.Windows.Forms;
using Xunit;

namespace PELTENOR.DocComposer.UI.Tests
{
    /// <summary>
    /// Answers the forms an action opens: each step, in order, waits for a new visible form it
    /// matches (by type, or a message box by caption) and acts on it. A failing step, a form no
    /// step expects, or a step that does not come within 30 s closes what the action opened and
    /// fails the test.
    /// </summary>
    internal sealed class Script
    {
        private readonly List<(Func<Form, bool> Match, Action<Form> Act)> _steps = new();

        public Script On<T>(Action<T> act) where T : Form
        {
            _steps.Add((f => f is T, f => act((T)f)));
            return this;
        }

        public Script OnMessage(string caption, string button)
        {
            _steps.Add((f => IsMessage(f) && f.Text == caption, f => Press(f, button)));
            return this;
        }

        private static bool IsMessage(Form form) => form.GetType().Name == "MessageBoxForm";

        private static bool Press(Form form, string button)
        {
            var found = form.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == button);
            found?.PerformClick();
            return found != null;
        }

        public void Run(Action action)
        {
            var before = Application.OpenForms.Cast<Form>().ToList();
            var seen = new HashSet<Form>(before);
            var started = DateTime.Now;
            int next = 0;
            Exception failure = null;

            using var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var opened = Application.OpenForms.Cast<Form>().Where(f => f.Visible && !before.Contains(f)).ToList();
                var unexpected = opened.FirstOrDefault(f => !seen.Contains(f) && !_steps.Skip(next).Any(step => step.Match(f)));
                if (failure == null && unexpected != null)
                    failure = new InvalidOperationException($"Unexpected form {unexpected.GetType().Name} '{unexpected.Text}'.");
                if (failure == null && next < _steps.Count && DateTime.Now - started > TimeSpan.FromSeconds(30))
                    failure = new TimeoutException($"Step {next + 1} of {_steps.Count} never came.");
                if (failure != null)
                {
                    // The topmost form goes first; a question on closing is answered No.
                    var last = opened.LastOrDefault();
                    last?.BeginInvoke(new Action(() => { if (!IsMessage(last) || !Press(last, "No")) last.Close(); }));
                    return;
                }
                var form = opened.FirstOrDefault(f => !seen.Contains(f) && next < _steps.Count && _steps[next].Match(f));
                if (form == null) return;
                seen.Add(form);
                var act = _steps[next++].Act;
                form.BeginInvoke(new Action(() =>
                {
                    try { act(form); }
                    catch (Exception ex) { failure ??= ex; }
                }));
            };
            timer.Start();
            try { action(); }
            catch (Exception ex) { failure ??= ex; }
            timer.Stop();
            if (failure != null) throw new Xunit.Sdk.XunitException("Script failed: " + failure);
            Assert.Equal(_steps.Count, next);
        }
    }
}
