// Sends through the mail component and prints its events: mono example.exe SMTPHOST [ADDRESS...]
using System;
using vbSendMail;

class Program
{
	static void Main(string[] args)
	{
		// On Windows with the component registered: clsSendMail mail = new clsSendMail();
		clsSendMail mail = new vbSendMail.StandIn.clsSendMailStandIn();
		mail.SendSuccesful += () => Console.WriteLine("SendSuccesful");
		// The handlers take their argument by ref because the interop's delegate types declare it
		// so; these lambdas only read it.
		mail.SendFailed += (ref string explanation) => Console.WriteLine("SendFailed: " + explanation);
		mail.Status += (ref string status) => Console.WriteLine("Status: " + status);
		mail.Progress += (ref int percent) => Console.WriteLine("Progress: " + percent + "%");

		// With no arguments the host is empty, so the lookup block below is skipped and
		// clsSendMailStandIn's Connect fails with "No SMTP host is set.", making Send raise
		// Progress 0 and then SendFailed.
		string host = args.Length > 0 ? args[0] : "";
		mail.set_SMTPHost(ref host);
		mail.set_POP3Host(ref host);
		Console.WriteLine("SMTPHost " + mail.get_SMTPHost() + ", POP3Host " + mail.get_POP3Host() + ", this host " + mail.GetIPHost());
		if (host != "")
		{
			string roundTrip = "", size = "";
			bool match = false;
			Console.WriteLine(host + " is " + mail.GetIPAddress(ref host) + ", ping " + mail.Ping(ref host, ref roundTrip, ref size, ref match) + " (" + roundTrip + " ms, " + size + " bytes, match " + match + ")");
		}
		for (int i = 1; i < args.Length; i++)
		{
			string address = args[i];
			bool valid = (bool)mail.IsValidEmailAddress(ref address);
			// The domain is whatever follows the first '@': with the '@' at index 3 the domain
			// starts at index 4. It is used only for a valid address.
			string domain = address.Substring(address.IndexOf('@') + 1);
			Console.WriteLine(address + (valid ? " is valid, MX " + mail.MXQuery(ref domain) : " is not valid"));
		}
		string fallback = "application/octet-stream";
		Console.WriteLine("ticket.pdf is " + mail.GetContentType("ticket.pdf", ref fallback) + ", aGVsbG8= is " + mail.DecodeBase64String("aGVsbG8="));

		// Connect opens the session that Send then reuses, since Connect returns true at once
		// while a client is held; Send disconnects at its end, so Disconnect finds nothing to
		// close.
		Console.WriteLine("Connect: " + mail.Connect());
		mail.Send();
		mail.Disconnect();
		mail.Shutdown();
	}
}
