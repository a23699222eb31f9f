using System.Windows.Forms;
using Xunit;

namespace PELTENOR.DocComposer.UI.Tests
{
    /// <summary>
    /// Answers the forms an action opens: each step, in order, waits for a new visible form it
    /// matches (by type, or a message box by caption) and acts on it. A failing step, or one that
    /// never comes within 30 s, closes what the action opened and fails the test.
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
            _steps.Add((f => f.GetType().Name == "MessageBoxForm" && f.Text == caption,
                f => f.Controls.OfType<Button>().Single(b => b.Text.Replace("&", "") == button).PerformClick()));
            return this;
        }

        public void Run(Action action)
        {
            var before = Application.OpenForms.Cast<Form>().ToList();
            var seen = new HashSet<Form>(before);
            var started = DateTime.Now;
            int next = 0;
            Exception failure = null;
            void CloseOpened() { foreach (var f in Application.OpenForms.Cast<Form>().Except(before).Reverse().ToList()) f.Close(); }

            using var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                if (failure == null && next < _steps.Count && DateTime.Now - started > TimeSpan.FromSeconds(30))
                    failure = new TimeoutException($"Step {next + 1} of {_steps.Count} never came.");
                if (failure != null) { CloseOpened(); return; }
                if (next >= _steps.Count) return;
                var form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => !seen.Contains(f) && f.Visible && _steps[next].Match(f));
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
