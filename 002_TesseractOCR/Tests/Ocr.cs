/*
 * End-to-end tests of the OCR program. Each test class derives from Ocr, whose constructor builds
 * a fresh working folder with run.sh, empties five tables, drains the sendalarm queue and makes
 * that folder current; Dispose undoes the folder change and deletes it. Tests either run the built
 * program as a child process or build a Form1 through reflection (Form, Call, Get) and drive its
 * private methods. They then check queue message labels and tbl_alarm rows. Parallel runs are
 * turned off because every test shares the database, the queue and the process's current folder.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.IO;
using System.Messaging;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Tesseract_OCR.Tests
{
    /// <summary>
    /// A working folder as run.sh lays it out, made the current folder, the database's tables
    /// emptied and the queue drained.
    /// </summary>
    public class Ocr : IDisposable
    {
        /// <summary>
        /// Five folders up from the test binary: the root against which scripts/run.sh and the
        /// built program's path are resolved.
        /// </summary>
        static readonly string Top = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
        /// <summary>
        /// xUnit makes a new instance for each test, so each test gets its own folder; the "N"
        /// format gives 32 hex digits without dashes.
        /// </summary>
        protected readonly string Work = Path.Combine(Path.GetTempPath(), "ocr-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Read before the constructor changes the current folder, so that Dispose can restore it.
        /// </summary>
        readonly string home = Environment.CurrentDirectory;
        internal readonly DBClassLocal Db = new DBClassLocal();
        protected readonly MessageQueue Queue = new MessageQueue(@".\private$\sendalarm");

        public Ocr()
        {
            // Only a finish within two minutes is checked here, not run.sh's exit code.
            Run("bash", Path.Combine(Top, "scripts/run.sh") + " workdir " + Work, Top);
            foreach (string t in new[] { "tbl_alarm", "tbl_alarm_list", "tbl_alarm_list_ref", "tbl_capturing_library", "tbl_enhancer_recipe" })
                Db.RunInsertDeleteUpdateQry("delete from " + t);
            // Each Receive waits up to 100 ms, and the first timeout throws and ends the loop, so
            // messages left by an earlier test cannot be read by Label.
            try { while (true) Queue.Receive(TimeSpan.FromMilliseconds(100)); } catch (MessageQueueException) { }
            // Done last, so that the relative paths the tests use ("system.ini", "alarm",
            // "C:/Infinite/...") resolve under Work; on a Unix runtime "C:/..." is not a rooted
            // path.
            Environment.CurrentDirectory = Work;
        }

        public void Dispose()
        {
            // Restored before the delete, so the process no longer sits inside the folder being
            // removed recursively.
            Environment.CurrentDirectory = home;
            Directory.Delete(Work, true);
        }

        /// <summary>
        /// Shell execution is off so that the exit code can be read; a run longer than 120000 ms
        /// fails the test, with the command line as the message.
        /// </summary>
        protected static int Run(string file, string args, string dir)
        {
            using (var p = Process.Start(new ProcessStartInfo(file, args) { WorkingDirectory = dir, UseShellExecute = false }))
            {
                Assert.True(p.WaitForExit(120000), file + " " + args);
                return p.ExitCode;
            }
        }

        /// <summary>Runs the built OCR from its start in the working folder.</summary>
        protected int StartOcr()
        {
            // Run under mono with Work as its folder, so the program reads that folder's
            // system.ini and captures; tests expect exit code 0.
            return Run("mono", Path.Combine(Top, "002_TesseractOCR/src/Tesseract_OCR/bin/Debug/net48/Tesseract_OCR.exe"), Work);
        }

        protected void AddAlarm(int id, string code, string toQueue, string text)
        {
            // As the tests show, the text the OCR reads is matched against code, and toQueue
            // becomes the first part of the queue label, as in "4711,1".
            Db.RunInsertDeleteUpdateQry("insert into tbl_alarm_list (id, alarm_code, alarm_code_to_queue, alarm_string) values (@id, @c, @q, @s)",
                new MySqlParameter("@id", id), new MySqlParameter("@c", code), new MySqlParameter("@q", toQueue), new MySqlParameter("@s", text));
        }

        /// <summary>A capture with one line of black text on white, as the enhancer leaves one.</summary>
        protected string Capture(string name, string text)
        {
            // Resolves under Work; the folder must already exist for Save to succeed.
            string path = Path.Combine(Work, "C:/Infinite/Alarm2", name);
            using (var bmp = new Bitmap(600, 100))
            using (var g = Graphics.FromImage(bmp))
            using (var font = new Font("DejaVu Sans", 24))
            {
                g.Clear(Color.White);
                // DrawString honours "\n", so "W9999\nUNKNOWN" draws two lines, and an empty text
                // leaves a plain white capture.
                g.DrawString(text, font, Brushes.Black, 10, 10);
                bmp.Save(path, System.Drawing.Imaging.ImageFormat.Jpeg);
            }
            return path;
        }

        protected string Label()
        {
            // Waits up to 10 seconds; on a timeout Receive throws MessageQueueException, so a
            // missing message fails the test.
            return Queue.Receive(TimeSpan.FromSeconds(10)).Label;
        }

        protected System.Data.DataTable Alarms()
        {
            // Ordering by id gives the row positions the tests index a fixed order.
            return Db.GetRecords("select * from tbl_alarm order by id");
        }

        /// <summary>The memory this process holds, in MB.</summary>
        protected static long Memory()
        {
            // Collecting and waiting for finalizers first makes the working set mostly reflect
            // live objects.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // Shifting by 20 divides by 1,048,576, e.g. 157,286,400 bytes gives 150.
            return Process.GetCurrentProcess().WorkingSet64 >> 20;
        }

        protected void NoLabel()
        {
            // Passes only if no message arrives within one second.
            Assert.Throws<MessageQueueException>(() => Queue.Receive(TimeSpan.FromSeconds(1)));
        }

        /// <summary>
        /// A Form1 as its constructor leaves it on an empty capture folder: components initialised,
        /// settings read, and the startup run stopped where it finds no capture, before it sends,
        /// logs or ends the process.
        /// </summary>
        internal static Form1 Form()
        {
            // Allocates a Form1 without running any constructor, so the constructor can then run
            // on this same object, which keeps whatever state it set before it threw.
            var form = (Form1)FormatterServices.GetUninitializedObject(typeof(Form1));
            // Reflection wraps what the constructor throws in a TargetInvocationException.
            var e = Assert.Throws<TargetInvocationException>(() => typeof(Form1).GetConstructor(Type.EmptyTypes).Invoke(form, null));
            // Any other inner exception means the startup run stopped somewhere else, and the test
            // fails.
            Assert.IsType<ArgumentOutOfRangeException>(e.InnerException);
            return form;
        }

        internal static object Call(object o, string method, params object[] args)
        {
            // Finds the method by name among the runtime type's non-public instance methods; event
            // handlers take (null, EventArgs.Empty); void methods return null.
            return o.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);
        }

        internal static T Get<T>(object o, string field)
        {
            var t = o.GetType();
            while (t.GetField(field, BindingFlags.Instance | BindingFlags.NonPublic) == null) t = t.BaseType;
            return (T)t.GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
        }

        /// <summary>
        /// Acts, from inside the modal loop, on the first window of this kind that shows.
        /// </summary>
        protected static void WhenShown(string kind, Action<Form> act)
        {
            // This is the Windows Forms timer, whose Tick runs on the UI thread, so it also fires
            // while a modal dialog's loop is pumping.
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                // Matches by the simple type name and requires the window to be visible, polling
                // every 100 ms.
                var f = Application.OpenForms.Cast<Form>().FirstOrDefault(o => o.GetType().Name == kind && o.Visible);
                if (f == null) return;
                // Stopped before acting, so closing or opening a window cannot trigger the action
                // a second time.
                timer.Stop();
                act(f);
            };
            timer.Start();
        }

        /// <summary>Closes the next message box and gives its text.</summary>
        protected static Func<string> CloseMessageBox()
        {
            string text = null;
            WhenShown("MessageBoxForm", f => { text = Get<string>(f, "msgbox_text"); f.Close(); });
            // Set up before the call that shows the box; call the returned getter after that call
            // returns. It gives null if no box was closed.
            return () => text;
        }
    }

    public class StartupRun : Ocr
    {
        [Fact]
        public void KnownCodeIsSentAndLogged()
        {
            // Of the two captures, the checks below expect only the second, which holds the known
            // code, to be read and logged.
            AddAlarm(1, "E1234 DOOR OPEN", "4711", "Door open");
            Capture("Alarm_1.jpg", "W9999 OLDER");
            string newest = Capture("Alarm_2.jpg", "E1234 DOOR OPEN");

            Assert.Equal(0, StartOcr());

            // The alarm's queue code, then ",1".
            Assert.Equal("4711,1", Label());
            var row = Alarms().Rows[0];
            Assert.Equal("E1234 DOOR OPEN", row["alarm_code"]);
            Assert.Equal("E1234 DOOR OPEN", row["alarm"]);
            // The data column holds the read text after a "(2)" prefix.
            Assert.Equal("(2)E1234 DOOR OPEN", row["data"]);
            // The stored file may be relative to Work, so it is resolved before comparing.
            Assert.Equal(newest, Path.GetFullPath(Path.Combine(Work, (string)row["file"])));
        }

        [Fact]
        public void UnknownTextAndBlankCaptureWithNoRecipeLeftAreUnidentified()
        {
            // The only recipe is already marked tried (tried = 1).
            Db.RunInsertDeleteUpdateQry("insert into tbl_enhancer_recipe (min, max, tried) values (250, 350, 1)");
            var form = Form();
            // Each capture is followed by Files and then Process, so the second Process sees the
            // blank capture.
            Capture("Alarm_1.jpg", "W9999\nUNKNOWN");
            Call(form, "Files");
            Call(form, "Process");
            Capture("Alarm_2.jpg", "");
            Call(form, "Files");
            Call(form, "Process");

            Assert.Equal("999,1", Label());
            Assert.Equal("999,1", Label());
            var rows = Alarms().Rows;
            // The two drawn lines are read as one text joined by a space.
            Assert.Equal(new object[] { "999", "Unidentified ERROR", "(2)W9999 UNKNOWN" }, new[] { rows[0]["alarm_code"], rows[0]["alarm"], rows[0]["data"] });
            // The blank capture leaves nothing after the prefix.
            Assert.Equal(new object[] { "999", "Unidentified ERROR", "(2)" }, new[] { rows[1]["alarm_code"], rows[1]["alarm"], rows[1]["data"] });
        }

        [Fact]
        public void BlankCaptureWritesTheNextRecipeAndStartsTheEnhancer()
        {
            // Crop of 20×10 at (10,5) inside the 40×20 raw image below; min and max should be
            // replaced by the untried recipe's values.
            File.WriteAllText("system.ini", "cx=10\ncy=5\ncw=20\nch=10\nmin=764\nmax=766\nst=wb\npt=Alarm2\nts=\n");
            using (var raw = new Bitmap(40, 20))
            {
                using (var g = Graphics.FromImage(raw)) g.Clear(Color.FromArgb(100, 100, 100));
                raw.Save("C:/Infinite/RawAlarm/raw.bmp", System.Drawing.Imaging.ImageFormat.Bmp);
            }
            Db.RunInsertDeleteUpdateQry("insert into tbl_enhancer_recipe (min, max, tried) values (250, 350, 0)");
            Capture("Alarm_0.jpg", "");

            Assert.Equal(0, StartOcr());

            // Only min and max change, to the recipe's 250 and 350; the other keys keep their
            // order.
            Assert.Equal("cx=10,cy=5,cw=20,ch=10,min=250,max=350,st=wb,pt=Alarm2,ts=", string.Join(",", File.ReadAllLines("system.ini")));
            Assert.Equal(1, Convert.ToInt32(Db.GetRecords("select tried from tbl_enhancer_recipe").Rows[0][0]));
            Bitmap result = null;
            // Polls up to 600 × 100 ms = 60 s for an enhancer output other than Alarm_0.jpg;
            // reading the bytes first leaves the file unlocked, and a file still being written
            // fails to decode and is tried again.
            for (int i = 0; i < 600 && result == null; i++)
            {
                System.Threading.Thread.Sleep(100);
                string file = Directory.GetFiles("C:/Infinite/Alarm2").FirstOrDefault(f => !f.EndsWith("Alarm_0.jpg"));
                try { result = new Bitmap(new MemoryStream(File.ReadAllBytes(file))); } catch (Exception) { }
                // Only an image of the crop's width, 20, is accepted.
                if (result != null && result.Width != 20) result = null;
            }
            Assert.Equal(new Size(20, 10), result.Size);
            // The centre of the uniform grey crop must come out bright after enhancing.
            Assert.True(result.GetPixel(10, 5).R > 200);
            // A blank capture with a recipe left is neither logged nor sent.
            Assert.Empty(Alarms().Rows);
            NoLabel();
        }
    }
}

namespace Tesseract_OCR.Tests
{
    public class Buttons : Ocr
    {
        [Fact]
        public void LinkStoresTheTextSendsTheAlarmAndTheNextCaptureMatches()
        {
            AddAlarm(7, "F1", "5150", "Fan stopped");
            var form = Form();

            // The child links the text to alarm id 7 and must exit with 0.
            Assert.Equal(0, Run("mono", LinkChild.Exe + " \"W5678 FAN STOP\" 7 C:/Infinite/Alarm2/Alarm_1.jpg", Work));

            Assert.Equal("5150,1", Label());
            // A later capture with the same text now matches the stored text and is sent with the
            // linked alarm's queue code.
            Capture("Alarm_2.jpg", "W5678 FAN STOP");
            Call(form, "Files");
            Call(form, "Process");
            Assert.Equal("5150,1", Label());
            var rows = Alarms().Rows;
            // The first row comes from the link and keeps the file path given to the child.
            Assert.Equal(new object[] { "5150", "Fan stopped", "(2)W5678 FAN STOP", "C:/Infinite/Alarm2/Alarm_1.jpg" }, new[] { rows[0]["alarm_code"], rows[0]["alarm"], rows[0]["data"], rows[0]["file"] });
            Assert.Equal(new object[] { "5150", "Fan stopped", "(2)W5678 FAN STOP" }, new[] { rows[1]["alarm_code"], rows[1]["alarm"], rows[1]["data"] });
        }

        [Fact]
        public void IsAllLettersOrDigitsTakesOnlyUppercaseLettersAndDigits()
        {
            Assert.True(Form1.IsAllLettersOrDigits("E1234"));
            // A lower-case letter and a hyphen are each rejected.
            Assert.False(Form1.IsAllLettersOrDigits("E1234a"));
            Assert.False(Form1.IsAllLettersOrDigits("E12-34"));
        }

        [Fact]
        public void ProcessReadsTheChosenFileWithoutTheTroubleshootFragments()
        {
            // Appended after the settings run.sh wrote; fragments are separated by "|" and, as the
            // expected data shows, " CHECK" is removed from the read text.
            File.AppendAllText("system.ini", "ts= CHECK|NOTHING\n");
            AddAlarm(1, "E1234 DOOR OPEN", "4711", "Door open");
            var form = Form();
            string chosen = Capture("Alarm_1.jpg", "E1234 DOOR OPEN CHECK");
            // The dialog is driven through its private fields by name; InitialDirectory makes it
            // open at Work.
            var dialog = Get<OpenFileDialog>(form, "openFileDialog");
            dialog.InitialDirectory = Work;
            WhenShown("DialogForm", f =>
            {
                Get<ComboBox>(dialog, "fileNameComboBox").Text = chosen;
                Get<Button>(dialog, "openSaveButton").PerformClick();
            });

            // The dialog runs modally inside this call, where the WhenShown timer picks the file
            // and clicks open.
            Call(form, "btOCR_Click", null, EventArgs.Empty);

            Assert.Equal("4711,1", Label());
            var row = Alarms().Rows.Cast<System.Data.DataRow>().Single();
            Assert.Equal("(2)E1234 DOOR OPEN", row["data"]);
            Assert.Equal(chosen, row["file"]);
        }

        [Fact]
        public void StartReadsEveryCaptureCopiesAndLogsWithoutSending()
        {
            var form = Form();
            string text = Capture("Alarm_1.jpg", "E1234 DOOR OPEN");
            // Nine blank captures, ten files in all, so the bar should end at 10.
            for (int i = 2; i <= 10; i++) Capture("Alarm_" + i + ".jpg", "");
            Call(form, "Files");
            // Armed before the start, because btnStart_Click waits in the modal message box.
            var message = CloseMessageBox();

            Call(form, "btnStart_Click", null, EventArgs.Empty);

            Assert.Equal("Done", message());
            Assert.Equal(10, Get<ProgressBar>(form, "progressBar1").Value);
            // Only the readable capture is copied to the alarm folder.
            Assert.Equal(new[] { "Alarm_1.jpg" }, Directory.GetFiles("alarm").Select(Path.GetFileName));
            var row = Alarms().Rows.Cast<System.Data.DataRow>().Single();
            Assert.Equal("E1234 DOOR OPEN", row["alarm_code"]);
            Assert.Equal(text, Path.GetFullPath((string)row["file"]));
            NoLabel();

            // A second start runs the bar again, and keeps nothing of each file's reading.
            long before = Memory();
            message = CloseMessageBox();
            Call(form, "btnStart_Click", null, EventArgs.Empty);
            Assert.Equal("Done", message());
            Assert.Equal(10, Get<ProgressBar>(form, "progressBar1").Value);
            long grown = Memory() - before;
            // Growth must stay under 20 MB across the second run.
            Assert.True(grown < 20, grown + " MB");
        }
    }
}

namespace Tesseract_OCR.Tests
{
    /// <summary>
    /// The Link job ends its process, so it runs in a child: "Tesseract_OCR.Tests.exe text id file"
    /// in the working folder, on a Form1 whose list shows that file and whose text box that text.
    /// </summary>
    static class LinkChild
    {
        /// <summary>
        /// Path of this test assembly, which mono runs as the child program.
        /// </summary>
        internal static readonly string Exe = typeof(LinkChild).Assembly.Location;

        /// <summary>
        /// Arguments in order: read text, alarm id, capture file.
        /// </summary>
        static void Main(string[] args)
        {
            // Built the same way as in the tests, so the form is in the same state as theirs.
            var form = Ocr.Form();
            Ocr.Get<TextBox>(form, "txtResult").Text = args[0];
            Ocr.Get<TextBox>(form, "txtLinkToAlarmCode").Text = args[1];
            Ocr.Get<ListBox>(form, "lstFile").Items.Add(args[2]);
            Ocr.Call(form, "btnLink_Click", null, EventArgs.Empty);
        }
    }
}
