/*
 * Sends e-mail over SMTP in two ways: through an instance that wraps one System.Net.Mail
 * SmtpClient, or through static helpers that build a fresh client for each message. The static
 * SendEmail picks its backend from a process-wide setting: the EASendMail library,
 * System.Net.Mail, or, for port 465 on the .NET path, the older System.Web.Mail (CDO) API. Every
 * path checks recipients only for an "@" and removes empty strings from the caller's lists in
 * place. Each path returns false on failure, leaving a message in ERROR or lastError, or the
 * caught exception in lastex.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Mail;
using System.Net;
using System.Web;
using System.IO;
using MiroRo.Misc;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;

namespace MiroRo
{
	/// <summary>
	/// Owns a SmtpClient that is created in either constructor and released by Dispose, so the
	/// Server, Port, User, Password and SSL properties write straight through to that client.
	/// </summary>
	public class HISMail : IDisposable
	{
		/// <summary>
		/// Chooses the backend for the static SendEmail; the instance send method ignores it.
		/// </summary>
		public enum AI_SMTPVariante
		{
			MailPlugin = 0,
			NETMail = 1
		}
		
		private const string m_strEASendMail_LicenseCode = "YOUR-EASENDMAIL-LICENSE-CODE";
		
		protected SmtpClient _Client;
		protected bool disposed;
		protected string _User;
		protected string _Pwd;

		/// <summary>
		/// Shared by all callers in the process; the default MailPlugin routes SendEmail to
		/// SendEmailEA.
		/// </summary>
		private static AI_SMTPVariante m_iSMTPVariante = AI_SMTPVariante.MailPlugin;
		/// <summary>
		/// When true, a listed attachment path that does not exist aborts the send; when false,
		/// that path is skipped and the mail goes out without it.
		/// </summary>
		private static bool m_bErrorOnMissingAttachment = true;

		/// <summary>
		/// Static and overwritten by every failing call on any instance or thread, so read it right
		/// after a false return.
		/// </summary>
		public static Exception lastex = null;
		/// <summary>
		/// Set by the static helpers for validation failures that return false without throwing;
		/// exceptions go to lastex instead.
		/// </summary>
		public static string ERROR = string.Empty;
		
		public string Server
		{
			get { return _Client.Host; }
			set { _Client.Host = value; }
		}

		public int Port
		{
			get { return _Client.Port; }
			set { _Client.Port = value; }
		}

		public string User
		{
			get { return _User; }
			// Every change rebuilds the credentials from the current user and password pair, so
			// setting both in either order ends with the last pair.
			set
			{
				_User = value;
				createCredentials();
			}
		}

		public string Password
		{
			set
			{
				_Pwd = value;
				createCredentials();
			}
		}

		public bool SSL
		{
			get { return _Client.EnableSsl; }
			set { _Client.EnableSsl = value; }
		}

		/// <summary>
		/// Uses explicit NetworkCredential only when both user and password differ from the empty
		/// string; for example, User "u" with Password "" falls back to the default Windows
		/// credentials.
		/// </summary>
		private void createCredentials()
		{
			if (_User != "" && _Pwd != "")
			{
				_Client.UseDefaultCredentials = false;
				_Client.Credentials = new NetworkCredential(_User, _Pwd);
			}
			else
			{
				_Client.UseDefaultCredentials = true;
			}
		}

		/// <summary>
		/// Holds the validation message from the instance send method; that method also throws the
		/// message, so the same text ends up in lastex.
		/// </summary>
		public string lastError = string.Empty;

		public HISMail()
		{
			_Client = new SmtpClient();
		}

		/// <summary>
		/// Assigns both fields before calling createCredentials once, so the credential check sees
		/// the final pair rather than a half-set one.
		/// </summary>
		public HISMail(string Server, int Port, string User, string Password, bool UseSSL = true)
		{
			_Client = new SmtpClient(Server, Port);
			_User = User;
			_Pwd = Password;
			createCredentials();

			if (UseSSL)
			{
				_Client.EnableSsl = true;
			}
			else
			{
				_Client.EnableSsl = false;
			}
		}

		~HISMail()
		{
			// do not re-create Dispose clean-up code here.
			// Calling Dispose(false) is optimal in terms of
			// readability and maintainability.
			Dispose(false);
		}

		public void Dispose()
		{
			// Dispose(bool disposing) executes in two distinct scenarios.
			// If disposing equals true, the method has been called directly
			// or indirectly by a user's code. Managed and unmanaged resources
			// can be disposed.
			// If disposing equals false, the method has been called by the
			// runtime from inside the finalizer and you should not reference
			// other objects. Only unmanaged resources can be disposed. 
			Dispose(true);
			// Take yourself off of the finalization queue 
			// to prevent finalization code for this object
			// from executing a second time.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Only the disposing path touches _Client, because a finalizer must not reach other
		/// managed objects; the disposed flag makes repeated calls harmless.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			// Check to see if Dispose has already been called. 
			if (this.disposed == false)
			{
				// If disposing equals true, dispose all managed
				// and unmanaged resources. 
				if (disposing)
				{
					// Dispose managed resources.
					_Client.Dispose();
				}

				// Note disposing has been done.
				disposed = true;
			}
		}

		/// <summary>
		/// Diese Funktion versendet Mails mit MailPlugin.DLL
		/// </summary>
		/// <param name="from">Absenderadresse</param>
		/// <param name="subject">Betreff</param>
		/// <param name="body">Nachricht</param>
		/// <param name="to">Empfängeradresse</param>
		/// <param name="attachments">Anlagen</param>
		/// <param name="cc">CC-Empfänger</param>
		/// <param name="bcc">BCC-Empfänger</param>
		/// <returns></returns>
		public bool send(string from, string subject, string body, List<string> to, List<string> attachments = null, List<string> cc = null, List<string> bcc = null)
		{
			// Created outside the try so that the finally block can always dispose it, and the
			// process-wide TLS setting is saved first so it can be restored whatever happens.
			MailMessage mail = new MailMessage();
			SecurityProtocolType origProtocol = System.Net.ServicePointManager.SecurityProtocol;
			try
			{
				mail.From = new MailAddress(from);
				// Strips empty entries from the caller's own list, so the list the caller passed
				// in is shorter after the call.
				while (to.Contains(""))
				{
					to.Remove("");
				}

				if (to.Count > 0)
				{
					foreach (string rcpt in to)
					{
						if (rcpt.Contains("@"))
						{
							mail.To.Add(new MailAddress(rcpt));
						}
						else
						{
							lastError = "Ungültige To-E-MailAdresse " + rcpt;
							// The exception is caught by the handler below, so the caller sees
							// false with the exception in lastex and the text in lastError.
							throw new SmtpException(lastError);
						}
					}
				}
				else
				{
					lastError = "Kein Empfänger angegeben";
					throw new Exception(lastError);
				}

				if (cc != null && cc.Count > 0)
				{
					while (cc.Contains(""))
					{
						cc.Remove("");
					}

					foreach (string rcpt in cc)
					{
						if (rcpt.Contains("@"))
						{
							mail.CC.Add(new MailAddress(rcpt));
						}
						else
						{
							lastError = "Ungültige CC-E-MailAdresse " + rcpt;
							throw new Exception(lastError);
						}
					}
				}

				if (bcc != null && bcc.Count > 0)
				{
					while (bcc.Contains(""))
					{
						bcc.Remove("");
					}

					foreach (string rcpt in bcc)
					{
						if (rcpt.Contains("@"))
						{
							mail.Bcc.Add(new MailAddress(rcpt));
						}
						else
						{
							lastError = "Ungültige BCC-E-MailAdresse " + rcpt;
							throw new Exception(lastError);
						}
					}
				}

				mail.Subject = subject;
				mail.Body = body;


				if (attachments != null && attachments.Count > 0)
				{
					foreach (string attach in attachments)
					{
						if (File.Exists(attach))
						{
							mail.Attachments.Add(new Attachment(attach));
						}
						else
						{
							if(m_bErrorOnMissingAttachment)
							{
								lastError = "Datei " + attach + " nicht vorhanden";
								throw new Exception(lastError);
							}
						}
					}
				}
				// Raises ServicePointManager.SecurityProtocol, which applies to the whole process,
				// just before sending; the finally block puts the saved value back.
				AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);
				_Client.Send(mail);
				return true;
			}
			catch (System.Exception ex)
			{
				lastex = ex;
				return false;
			}
			finally
			{
				System.Net.ServicePointManager.SecurityProtocol = origProtocol;
				// Disposing the message also releases any Attachment objects it holds, so their
				// file handles are freed.
				mail.Dispose();
			}
		}

		/// <summary>
		/// Takes effect for every later SendEmail call anywhere in the process.
		/// </summary>
		public static void setSMTPVariante(HISMail.AI_SMTPVariante iSMTPVariante)
		{
			m_iSMTPVariante = iSMTPVariante;
		}

		public static AI_SMTPVariante getSMTPVariante()
		{
			return m_iSMTPVariante;
		}

		public static void setErrorOnMissingAttachment(bool bErrorOnMissingAttachment)
		{
			m_bErrorOnMissingAttachment = bErrorOnMissingAttachment;
		}

		/// <summary>
		/// Dispatches on m_iSMTPVariante and passes all arguments through unchanged, so both
		/// backends share one signature and return convention.
		/// </summary>
		public static bool SendEmail(List<string> listRecipientsTo, String strFromAddress, String strSubject, String strBody, String strUserName, String strPassword, String strServer, int iPort, List<string> listAttachments = null, bool bSSL = true, List<string> listRecipientsCC = null, List<string> listRecipientsBCC = null, bool bBodyHtml = false)
		{
			if (m_iSMTPVariante == AI_SMTPVariante.NETMail)
			{
				return SendEmailNET(listRecipientsTo, strFromAddress, strSubject, strBody, strUserName, strPassword, strServer, iPort, listAttachments, bSSL, listRecipientsCC, listRecipientsBCC, bBodyHtml);
			}
			else
			{
				return SendEmailEA(listRecipientsTo, strFromAddress, strSubject, strBody, strUserName, strPassword, strServer, iPort, listAttachments, bSSL, listRecipientsCC, listRecipientsBCC, bBodyHtml);
			}
		}

		/// <summary>
		/// Builds a CDO message whose configuration fields carry server, port, basic authentication
		/// and SSL. sendusing "2" selects sending over the network and smtpusessl forces an
		/// encrypted connection from the start. It sets only To, From, subject, body and
		/// attachments.
		/// </summary>
		private static bool sendMailNETImlicitSSL(List<string> listRecipients, String strFromAddress, String strSubject, String strBody, String strUserName, String strPassword, String strServer, List<string> listAttachments = null, int iPort = 465)
		{
			System.Web.Mail.MailMessage msg = new System.Web.Mail.MailMessage();
			
			try 
			{
				msg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserver", strServer);
				msg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", iPort.ToString());
				
				msg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusing", "2");
				msg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1");
				msg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", strUserName);
				msg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", strPassword);
				msg.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true");
				
				string strTo = "";
				foreach (string to in listRecipients)
				{
					if (to.Contains("@"))
					{ 
						// Joins the recipients with commas; for example, "a@x" and "b@y" become
						// "a@x,b@y," and the Trim below removes the trailing comma.
						strTo += to + ",";
					}
					else
					{
						ERROR = ("ungültige To-E-Mail-Adresse " + to);
						return false;
					}
				}
				
				strTo = strTo.Trim(new char[] { ',' });
				
				msg.To = strTo;
				
				if (strFromAddress.Contains(","))
				{
					char[] chrSeparator = new char[] { ',' };
					string[] strAN = strFromAddress.Split(chrSeparator);
					if(! strAN[1].StartsWith("\""))
					{
						strAN[1] = "\"" + strAN[1];
					}
					if(! strAN[1].EndsWith("\""))
					{
						strAN[1] = strAN[1] + "\"";
					}
					msg.From = strAN[1] + "<" + strAN[0] + ">";
				}
				else
				{
					msg.From = strFromAddress;
				}
				
				
				msg.Subject = strSubject;
				msg.Body = strBody;

				if(listAttachments != null && listAttachments.Count > 0)
				{
					while(listAttachments.Contains(""))
					{
						listAttachments.Remove("");
					}
					foreach(string strAttachment in listAttachments)
					{
						if(File.Exists(strAttachment))
						{
							msg.Attachments.Add(new System.Web.Mail.MailAttachment(strAttachment));
						}
						else
						{
							if(m_bErrorOnMissingAttachment)
							{
								ERROR = "Datei " + strAttachment + " nicht vorhanden";
								return false;
							}
						}
					}
				}
				
				// Points the static SmtpMail at "server:port" in addition to the per-message
				// fields set above.
				System.Web.Mail.SmtpMail.SmtpServer = strServer + ":" + iPort.ToString();
				System.Web.Mail.SmtpMail.Send(msg);
				return true;
			}
			catch (Exception x)
			{
				lastex = x;
				return false;
			}	
		}

		/// <summary>
		/// Port 465 goes to the CDO helper because System.Net.Mail.SmtpClient upgrades a plain
		/// connection with STARTTLS and cannot open a connection that is encrypted from the start.
		/// CC, BCC and the HTML flag are not passed on that branch. Every other port builds a fresh
		/// client and message, which the finally block disposes.
		/// </summary>
		private static bool SendEmailNET(List<string> listRecipientsTo, String strFromAddress, String strSubject, String strBody, String strUserName, String strPassword, String strServer, int iPort, List<string> listAttachments, bool bSSL, List<string> listRecipientsCC, List<string> listRecipientsBCC, bool bBodyHtml)
		{
			SmtpClient smtpClient = null;
			MailMessage mailMessage = null;
			SecurityProtocolType origProtocol = System.Net.ServicePointManager.SecurityProtocol;
			try
			{
				if (iPort == 465)
				{
					// The finally block still runs here and restores the security protocol; both
					// objects are still null, so it disposes nothing.
					return (sendMailNETImlicitSSL(listRecipientsTo, strFromAddress, strSubject, strBody, strUserName, strPassword, strServer, listAttachments, iPort));
				}
				else
				{
					smtpClient = new SmtpClient(strServer, iPort);
					mailMessage = new MailMessage();

					smtpClient.Credentials = new NetworkCredential(strUserName, strPassword);
					// Assigns the process-wide callback, which stays in place after this method
					// returns and applies to later TLS connections made through
					// ServicePointManager.
					System.Net.ServicePointManager.ServerCertificateValidationCallback = ValidateServerCertificate;
					if (bSSL)
					{
						smtpClient.EnableSsl = true;
					}
					else
					{
						smtpClient.EnableSsl = false;
					}
					if (strFromAddress.Contains(","))
					{
						char[] chrSeparator = new char[] { ',' };
						string[] strAN = strFromAddress.Split(chrSeparator);
						mailMessage.From = new MailAddress(strAN[0], strAN[1]);
					}
					else
					{
						mailMessage.From = new MailAddress(strFromAddress);
					}
					while(listRecipientsTo.Contains(""))
					{
						listRecipientsTo.Remove("");
					} 
					foreach(string strRecipient in listRecipientsTo)
					{
						if(strRecipient.Contains("@"))
						{
							mailMessage.To.Add(new MailAddress(strRecipient));
						}
						else
						{
							ERROR = "Ungültige To-E-Mail-Adresse " + strRecipient;
							return false;
						}
					}
					// A null CC or BCC list is skipped, while an empty one passes through the loop
					// without adding anything.
					if(listRecipientsCC != null)
					{
						while(listRecipientsCC.Contains(""))
						{
							listRecipientsCC.Remove("");
						} 
						foreach(string strRecipientCC in listRecipientsCC)
						{
							if(strRecipientCC.Contains("@"))
							{
								mailMessage.CC.Add(new MailAddress(strRecipientCC));
							}
							else
							{
								ERROR = "Ungültige CC-E-Mail-Adresse " + strRecipientCC;
								return false;
							}
						}
					}
					if(listRecipientsBCC != null)
					{
						while(listRecipientsBCC.Contains(""))
						{
							listRecipientsBCC.Remove("");
						} 
						foreach(string strRecipientBCC in listRecipientsBCC)
						{
							if(strRecipientBCC.Contains("@"))
							{
								mailMessage.Bcc.Add(new MailAddress(strRecipientBCC));
							}
							else
							{
								ERROR = "Ungültige BCC-E-Mail-Adresse " + strRecipientBCC;
								return false;
							}
						}
					}
					mailMessage.Subject = strSubject;
					mailMessage.Body = strBody;
					mailMessage.IsBodyHtml = bBodyHtml;

					if(listAttachments != null && listAttachments.Count > 0)
					{
						while(listAttachments.Contains(""))
						{
							listAttachments.Remove("");
						}
						foreach(string strAttachment in listAttachments)
						{
							if(File.Exists(strAttachment))
							{
								mailMessage.Attachments.Add(new System.Net.Mail.Attachment(strAttachment));
							}
							else
							{
								if(m_bErrorOnMissingAttachment)
								{
									ERROR = "Datei " + strAttachment + " nicht vorhanden";
									return false;
								}
							}
						}
					}
					// Same process-wide TLS setting as the instance send; the original value is
					// restored in finally.
					AI_GlobaleFunktionenCS.setSecurityProtocolTlsMax(false);
					smtpClient.Send(mailMessage);
					return true;
				}

			}
			catch (System.Exception x)
			{
				lastex = x;
				return false;
			}
			finally
			{
				System.Net.ServicePointManager.SecurityProtocol = origProtocol;
				if (mailMessage != null)
				{
					if (mailMessage.Attachments != null && mailMessage.Attachments.Count > 0)
					{
						// Each attachment is disposed explicitly before the message itself, which
						// releases the files opened from the attachment paths.
						foreach (System.Net.Mail.Attachment att in mailMessage.Attachments)
						{
							att.Dispose();
						}
					}
					mailMessage.Dispose();
				}
				if (smtpClient != null) { smtpClient.Dispose(); }
			}
        }

		/// <summary>
		/// Accepts a server certificate only when the TLS handshake reported no policy errors at
		/// all, such as a name mismatch or a broken chain.
		/// </summary>
		private static bool ValidateServerCertificate(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certification, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
		{
			return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
		}

		/// <summary>
		/// Sends through the EASendMail library: the message is filled in first, then a server
		/// object carries host, port, login and connection type, and SmtpClient.SendMail sends them
		/// together. No resources are disposed explicitly here.
		/// </summary>
		private static bool SendEmailEA(List<string> listRecipientsTo, String strFromAddress, String strSubject, String strBody, String strUserName, String strPassword, String strServer, int iPort, List<string> listAttachments, bool bSSL, List<string> listRecipientsCC, List<string> listRecipientsBCC, bool bBodyHtml)
		{
			try
			{
				EASendMail.SmtpMail objSmtpMail = new EASendMail.SmtpMail(m_strEASendMail_LicenseCode);
				
				// Unlike the CC and BCC lists, empty strings are not removed from the To list on
				// this path, so an empty entry fails the "@" check.
				foreach(string strRecipient in listRecipientsTo)
				{
					if(strRecipient.Contains("@"))
					{
						objSmtpMail.To.Add(new EASendMail.MailAddress(strRecipient));
					}
					else
					{
						ERROR = "Ungültige To-E-Mail-Adresse " + strRecipient;
						return false;
					}
				}
				
				if(listRecipientsCC != null)
				{
					while(listRecipientsCC.Contains(""))
					{
						listRecipientsCC.Remove("");
					} 
					foreach(string strRecipientCC in listRecipientsCC)
					{
						if(strRecipientCC.Contains("@"))
						{
							objSmtpMail.Cc.Add(new EASendMail.MailAddress(strRecipientCC));
						}
						else
						{
							ERROR = "Ungültige CC-E-Mail-Adresse " + strRecipientCC;
							return false;
						}
					}
				}
				
				if(listRecipientsBCC != null)
				{
					while(listRecipientsBCC.Contains(""))
					{
						listRecipientsBCC.Remove("");
					} 
					foreach(string strRecipientBCC in listRecipientsBCC)
					{
						if(strRecipientBCC.Contains("@"))
						{
							objSmtpMail.Bcc.Add(new EASendMail.MailAddress(strRecipientBCC));
						}
						else
						{
							ERROR = "Ungültige BCC-E-Mail-Adresse " + strRecipientBCC;
							return false;
						}
					}
				}
				
				if(strFromAddress.Contains(","))
				{
					objSmtpMail.From = new EASendMail.MailAddress(strFromAddress.Substring(strFromAddress.IndexOf(",") + 1),strFromAddress.Substring(0,strFromAddress.IndexOf(",")));
				}
				else
				{
					objSmtpMail.From = new EASendMail.MailAddress(strFromAddress);
				}
				objSmtpMail.Subject = strSubject;
				// The library keeps separate HTML and plain-text bodies, so exactly one of the two
				// is filled depending on the flag.
				if(bBodyHtml)
				{
					objSmtpMail.HtmlBody = strBody;
				}
				else
				{
					objSmtpMail.TextBody = strBody;
				}
				EASendMail.SmtpServer strobjSmtpServerLogin = new EASendMail.SmtpServer(strServer,iPort);
				strobjSmtpServerLogin.User = strUserName;
				strobjSmtpServerLogin.Password = strPassword;
				if(bSSL)
				{
					// With SSL requested, the connection type is ConnectSSLAuto, which lets the
					// library choose between an encrypted connection and a STARTTLS upgrade;
					// without SSL, ConnectNormal is used.
					strobjSmtpServerLogin.ConnectType = EASendMail.SmtpConnectType.ConnectSSLAuto;
				}
				else
				{
					strobjSmtpServerLogin.ConnectType= EASendMail.SmtpConnectType.ConnectNormal;
				}
				EASendMail.SmtpClient objSmtpClient = new EASendMail.SmtpClient();

				if(listAttachments != null && listAttachments.Count > 0)
				{
					while(listAttachments.Contains(""))
					{
						listAttachments.Remove("");
					}
					foreach(string strAttachment in listAttachments)
					{
						if(File.Exists(strAttachment))
						{
							objSmtpMail.AddAttachment(strAttachment);
						}
						else
						{
							// Attachments are checked after the client is built but before
							// sending, so a missing file still stops the mail before any
							// connection is attempted.
							if(m_bErrorOnMissingAttachment)
							{
								ERROR = "Datei " + strAttachment + " nicht vorhanden";
								return false;
							}
						}
					}
				}

				objSmtpClient.SendMail(strobjSmtpServerLogin,objSmtpMail);
				return true;
			}
			catch (System.Exception x)
			{
				lastex = x;
				return false;
			}	
		}
	}
}
