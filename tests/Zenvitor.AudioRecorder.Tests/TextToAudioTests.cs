/*
 * The AudioText page (AudioTextContent hosting TextAudioContent) speaks pasted or typed text
 * with the local voice (espeak-ng) into a WAV in the chosen output folder, plays it, stops a long
 * conversion on Cancel, answers empty text with its message, and gates the cloud voice: without paid
 * time (Passport stand-in) the box offers Buy, which opens the purchase page.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Zenvitor.AudioRecorder.Controls;
using Zenvitor.AudioRecorder.Forms;

namespace Zenvitor.AudioRecorder.Tests
{
    /// <summary>
    /// The "app" collection runs this class one test at a time with the other UI classes, all on
    /// the one program.
    /// </summary>
    [Collection("app")]
    public class TextToAudioTests : IDisposable
    {
        /// <summary>
        /// A new folder under Ui.Root for each test, named with a GUID in "N" form, so no test sees
        /// another's files.
        /// </summary>
        private readonly string output;
        /// <summary>
        /// The folder setting found before the test, put back in Dispose.
        /// </summary>
        private readonly string oldOutput;
        private readonly TextAudioContent page;

        public TextToAudioTests()
        {
            Ui.Start();
            output = Path.Combine(Ui.Root, "speech-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(output);
            oldOutput = AppConfig.TextToAudioOutputDir;
            page = Ui.Run(() =>
            {
                AudioRecorderForm.ShowContent(ContentType.AudioText);
                // What the page's folder button stores once a folder is chosen.
                AppConfig.TextToAudioOutputDir = output;
                // The text page sits inside the AudioText content, so two field lookups reach it.
                return Ui.Field<TextAudioContent>(Ui.Field<AudioTextContent>(AudioRecorderForm.Instance, "contentAudioText"), "textAudio");
            });
        }

        /// <summary>
        /// Clears the cloud box and the text, restores the folder setting and returns to the Index
        /// page on the UI thread; the folder and its files are deleted last.
        /// </summary>
        public void Dispose()
        {
            Ui.Run(() =>
            {
                Field<CustomCheckBox>("chkUseCloud").IsChecked = false;
                Field<TextBox>("txtTextToAudio").Text = "";
                AppConfig.TextToAudioOutputDir = oldOutput;
                AudioRecorderForm.ShowContent(ContentType.Index);
            });
            Directory.Delete(output, true);
        }

        private T Field<T>(string name)
        {
            return Ui.Field<T>(page, name);
        }

        /// <summary>Clicks Convert with the text and waits until the page is ready again.</summary>
        private string Convert(string text)
        {
            Ui.Run(() =>
            {
                Field<TextBox>("txtTextToAudio").Text = text;
                Ui.Click(Field<RoundButton2>("btnConvertTextToAudio"));
            });
            // While Convert is disabled the lambda returns null, so polling goes on for up to 60
            // s; once enabled, txtAudioCreated holds the created file's path.
            return Ui.WaitFor(() => Field<RoundButton2>("btnConvertTextToAudio").Enabled ? Field<TextBox>("txtAudioCreated").Text : null, 60000);
        }

        [Fact]
        public void PastedTextBecomesAWavInTheOutputFolderThatPlays()
        {
            // Before any conversion the box shows the output folder itself.
            Assert.Equal(output, Ui.Run(() => Field<TextBox>("txtAudioCreated").Text));
            Ui.Run(() =>
            {
                // Paste takes the clipboard text; the next line checks that it reached the text
                // box.
                Clipboard.SetText("Hello from the text to audio page.");
                Ui.Click(Field<RoundButton2>("btnTextToAudioPaste"));
            });
            Assert.Equal("Hello from the text to audio page.", Ui.Run(() => Field<TextBox>("txtTextToAudio").Text));
            string shortFile = Convert(Ui.Run(() => Field<TextBox>("txtTextToAudio").Text));
            // 8 repeats of a 41-character sentence make 328 characters against the 34 pasted ones,
            // so the second WAV should exceed three times the first.
            string longFile = Convert(string.Concat(Enumerable.Repeat("This sentence is spoken many times over. ", 8)));

            Assert.Equal(output, Path.GetDirectoryName(shortFile));
            Assert.Equal(".wav", Path.GetExtension(longFile));
            // The first four bytes, read as ASCII, must be "RIFF", the WAV container header.
            Assert.Equal("RIFF", new string(File.ReadAllBytes(shortFile).Take(4).Select(b => (char)b).ToArray()));
            Assert.True(new FileInfo(longFile).Length > 3 * new FileInfo(shortFile).Length);

            Ui.Run(() => Ui.Click(Field<RoundButton2>("btnTextToAudioPlay")));
            // Play is expected to open the latest file, longFile, through xdg-open, which appends
            // it to the opened list.
            Ui.WaitFor(() => Ui.Opened().Contains(longFile) ? "played" : null);
        }

        [Fact]
        public void CancelStopsALongConversion()
        {
            Ui.Run(() =>
            {
                // 35 repeats of a 56-character sentence give 1960 characters, long enough that
                // Cancel arrives mid-conversion.
                Field<TextBox>("txtTextToAudio").Text = string.Concat(Enumerable.Repeat("A long text that takes the voice a good while to speak. ", 35));
                Ui.Click(Field<RoundButton2>("btnConvertTextToAudio"));
                // Cancel is already enabled within the same UI call as the click, so the
                // conversion does not block the click handler.
                Assert.True(Field<RoundButton2>("btnCancelTextToAudio").Enabled);
                Ui.Click(Field<RoundButton2>("btnCancelTextToAudio"));
            });

            // A stopped conversion gives no file, which the page reports as not converted.
            var box = Ui.WaitForForm<MessageBoxForm>();
            Assert.Equal(CommUtilities.Lang.Get("ConvertFailed"), Ui.Run(() => Ui.Field<Label>(box, "lblMessage").Text));
            Ui.Run(() => box.Close());
            // The cancelled conversion leaves the output folder empty.
            Assert.Empty(Directory.GetFiles(output));
        }

        [Fact]
        public void EmptyTextGetsThePagesMessage()
        {
            // Post, not Run: the message box is modal, and Ui.Run would block until it closed.
            Ui.Post(() =>
            {
                Field<TextBox>("txtTextToAudio").Text = "";
                Ui.Click(Field<RoundButton2>("btnConvertTextToAudio"));
            });

            // WaitForForm polls for the visible box; closing it lets the posted click return.
            var box = Ui.WaitForForm<MessageBoxForm>();
            Assert.Equal(CommUtilities.Lang.Get("PleaseInputText"), Ui.Run(() => Ui.Field<Label>(box, "lblMessage").Text));
            Ui.Run(() => box.Close());
            Assert.Empty(Directory.GetFiles(output));
        }

        [Fact]
        public void CloudVoiceWithoutPaidTimeOffersThePurchase()
        {
            // Posted because the click opens a modal purchase box.
            Ui.Post(() =>
            {
                Field<CustomCheckBox>("chkUseCloud").IsChecked = true;
                Field<TextBox>("txtTextToAudio").Text = "Cloud voice, please.";
                Ui.Click(Field<RoundButton2>("btnConvertTextToAudio"));
            });

            var box = Ui.WaitForForm<MessageBox2Form>();
            Ui.Run(() => Ui.Click(Ui.Field<RoundButton2>(box, "btnBuy")));
            // WaitClosed also waits for the modal loop to end and showingInstance to clear, so
            // later forms can show.
            Ui.WaitClosed<MessageBox2Form>();
            // The purchase address reaches xdg-open, which records it in the opened list.
            Ui.WaitFor(() => Ui.Opened().Contains(Url.Purchase) ? "shown" : null);
            // After the refusal Convert is enabled again and no file was written.
            Assert.True(Ui.Run(() => Field<RoundButton2>("btnConvertTextToAudio").Enabled));
            Assert.Empty(Directory.GetFiles(output));
        }
    }
}
