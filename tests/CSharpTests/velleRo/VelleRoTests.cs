using System;
using System.IO;
using System.Linq;
using TestSupport;
using Xunit;

namespace velleRoTests
{
    public class VelleRoTests
    {
        [Fact]
        public void SendEmailSync_DeliversSubjectBodyAndAttachments()
        {
            // A unique folder with a trailing separator, so dir + file name forms a path.
            string dir = Path.Combine(Path.GetTempPath(), "velleRo_" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(dir);
            File.WriteAllText(dir + "a.txt", "first");
            File.WriteAllText(dir + "b.csv", "1;2");
            using (var server = new SmtpSink())
            {
                // pPfad and pDateiname hold comma-separated lists paired by position: dir with
                // a.txt, dir with b.csv.
                var mail = new velleRo.velleRo
                {
                    pSmtp = "127.0.0.1",
                    pAbsender = "scanner@example.com",
                    pEmpfaenger = "office@example.com",
                    pMailBetreff = "Scans",
                    pMailText = "Hier die Daten",
                    pBenutzername = "user",
                    pPasswort = "secret",
                    pPfad = dir + "," + dir,
                    pDateiname = "a.txt,b.csv"
                };
                mail.sendEmailSync();

                // Assert.Single also checks that both attachments went out in one message.
                string raw = Assert.Single(server.Messages);
                Assert.Contains("Subject: Scans", raw);
                Assert.Contains("Hier die Daten", raw);
                Assert.Contains("a.txt", raw);
                Assert.Contains("b.csv", raw);
            }
        }

        [Fact]
        public void SendSyncThenAsync_ReleasesTheAttachedFile()
        {
            string dir = Path.Combine(Path.GetTempPath(), "velleRo_" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(dir);
            File.WriteAllText(dir + "scans.csv", "1;2");
            using (var server = new SmtpSink())
            {
                var mail = new velleRo.velleRo
                {
                    pSmtp = "127.0.0.1", pAbsender = "scanner@example.com", pEmpfaenger = "office@example.com",
                    pMailText = "Scans", pBenutzername = "user", pPasswort = "secret", pPfad = dir, pDateiname = "scans.csv"
                };
                mail.sendEmailSync();
                var done = new System.Threading.ManualResetEventSlim();
                velleRo.velleRo.EmailSend callback = e => done.Set();
                // The callback is passed by ref and signals the event once sending ends.
                mail.sendEmailAsync(ref callback);
                Assert.True(done.Wait(10000));
                Assert.Equal(2, server.Messages.Count);
                // Rewriting the file after both sends checks that the attachment is no longer held
                // open.
                File.WriteAllText(dir + "scans.csv", "3;4");
                Assert.Equal("3;4", File.ReadAllText(dir + "scans.csv"));
            }
        }

        [Fact]
        public void SendEmailAsync_ToServerThatIsNotThere_CallsBackWithTheError()
        {
            // Nothing listens on 127.0.0.2:25 (the sink listens on 127.0.0.1 only).
            var mail = new velleRo.velleRo
            {
                pSmtp = "127.0.0.2", pAbsender = "scanner@example.com", pEmpfaenger = "office@example.com",
                pMailText = "Scans", pBenutzername = "user", pPasswort = "secret"
            };
            var done = new System.Threading.ManualResetEventSlim();
            Exception error = null;
            // The error travels in the callback argument instead of being thrown to the caller.
            velleRo.velleRo.EmailSend callback = e => { error = e.Error; done.Set(); };
            mail.sendEmailAsync(ref callback);
            Assert.True(done.Wait(10000));
            Assert.NotNull(error);
        }

        [Fact]
        public void Setters_RejectMalformedAndMissingAddresses()
        {
            var mail = new velleRo.velleRo { pBenutzername = "user", pPasswort = "secret" };
            // A bare host name is accepted, while the URL form on the next line is rejected.
            mail.pSmtp = "localhost";
            Assert.Throws<ArgumentException>(() => mail.pSmtp = "smtp://mail.example.com");
            Assert.Throws<ArgumentException>(() => mail.pEmpfaenger = "no address");
            mail.pSmtp = "127.0.0.1";
            // The send throws ArgumentException because the sender was never set and the rejected
            // recipient was not stored.
            Assert.Throws<ArgumentException>(() => mail.sendEmailSync());
        }
    }
}
