using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using Xunit;

namespace PWordPrompt.Tests
{
    /// <summary>
    /// Runs a job that opens modal windows (under Xvfb) and answers each new window in turn, from
    /// a timer that the job's own modal loop runs. A window left unanswered is closed after 20 s.
    /// </summary>
    public static class Windows
    {
        public static void Run(Action job, params Action<Form>[] answers)
        {
            var handled = new HashSet<Form>();
            int next = 0, ticks = 0;
            ExceptionDispatchInfo failure = null;
            using (var timer = new Timer { Interval = 200 })
            {
                timer.Tick += (s, e) =>
                {
                    var form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && !handled.Contains(f));
                    if (form == null)
                    {
                        if (++ticks > 100) foreach (var f in Application.OpenForms.Cast<Form>().ToList()) f.Close();
                        return;
                    }
                    handled.Add(form);
                    var answer = next < answers.Length ? answers[next++] : f => throw new Exception("unexpected window " + f.Text);
                    form.BeginInvoke(new Action(() =>
                    {
                        try { answer(form); }
                        catch (Exception ex) { failure = failure ?? ExceptionDispatchInfo.Capture(ex); form.Close(); }
                    }));
                };
                timer.Start();
                job();
            }
            failure?.Throw();
            Assert.Equal(answers.Length, next);
        }

        public static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        public static void Click(Form form, string text) => All(form).OfType<Button>().First(b => b.Text == text).PerformClick();

        public static string MessageText(Form box) => (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);

        /// <summary>Types the path into an open-file dialog and opens it.</summary>
        public static void PickFile(Form dialog, string path)
        {
            All(dialog).OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && !c.Text.Contains("(*.")).Text = path;
            Click(dialog, "Open");
        }

        /// <summary>The file in which the add-in remembers its last configuration.</summary>
        public static string RecentConfig => Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\FMPostWordPrompt\RecentConfig.txt";

        /// <summary>A fresh settings folder holding the recent-configuration file.</summary>
        public static void RememberConfig(string path)
        {
            var dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir);
            var file = new FileInfo(RecentConfig);
            file.Directory.Create();
            File.WriteAllText(file.FullName, path);
        }

        public static string SampleConfig => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PWordPromptConfig.txt");
    }
}
