/*
 * Sends one mail with an attachment and a copy recipient through HISMail.SendEmail to a local
 * SmtpServer that requires a log-on, then checks what the server received.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using MailServer;
using MiroRo;
using Xunit;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// HISMail's default route (the EASendMail stand-in) to the SMTP stand-in on 127.0.0.1,
	/// with a log-on.
	/// </summary>
	public class MailTests
	{
		[Fact]
		public void MailKommtMitAnhangBeimServerAn()
		{
			string strAnhang = Path.Combine(Path.GetTempPath(), "anhang-" + Guid.NewGuid().ToString("N") + ".txt");
			File.WriteAllText(strAnhang, "Bestand 4711");
			try
			{
				using (SmtpServer server = new SmtpServer(0, null, "his", "geheim"))
				{
					// If sending fails, HISMail.lastex is shown as the assertion message.
					Assert.True(HISMail.SendEmail(new List<string> { "filiale@example.org" }, "zentrale@example.org", "Tagesabschluss 001", "Umsatz gebucht",
						"his", "geheim", "127.0.0.1", server.Port, new List<string> { strAnhang }, false, null, new List<string> { "kopie@example.org" }), HISMail.lastex?.ToString());

					Mail mail = Assert.Single(server.Mails);
					Assert.Equal("his", mail.User);
					Assert.Equal("zentrale@example.org", mail.From);
					// The copy recipient is delivered as a second envelope recipient, yet no Bcc
					// header appears.
					Assert.Equal(new[] { "filiale@example.org", "kopie@example.org" }, mail.To);
					Assert.Equal("Tagesabschluss 001", mail.Header("Subject"));
					Assert.Null(mail.Header("Bcc"));
					// The body and the attachment are matched as Base64 of their UTF-8 bytes.
					Assert.Contains(Convert.ToBase64String(Encoding.UTF8.GetBytes("Umsatz gebucht")), mail.Data);
					Assert.Contains("attachment; filename=" + Path.GetFileName(strAnhang), mail.Data);
					Assert.Contains(Convert.ToBase64String(Encoding.UTF8.GetBytes("Bestand 4711")), mail.Data);
				}
			}
			finally
			{
				// The attachment sits in the temp folder, outside any job folder, so it is removed
				// here.
				File.Delete(strAnhang);
			}
		}
	}
}
