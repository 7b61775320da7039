// STAND-IN, not the real component: the SMTP mail ActiveX component is a Windows COM DLL that this
// machine cannot load, and there is no COM here. This class takes its place behind the interop's
// clsSendMail interface so that the interop's own event plumbing (__clsSendMail_EventProvider and
// __clsSendMail_SinkHelper) runs for real. Each member does plain work with the BCL or DnsClient.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text;
using DnsClient;

namespace vbSendMail.StandIn
{
	public class clsSendMailStandIn : clsSendMail, IConnectionPointContainer
	{
		private const int CONNECT_E_NOCONNECTION = unchecked((int)0x80040200);
		private readonly ConnectionPoint m_ConnectionPoint;
		private readonly __clsSendMail_Event m_Events;
		private string m_SMTPHost = "";
		private string m_POP3Host = "";
		private TcpClient m_Client;
		private StreamReader m_Reader;
		private StreamWriter m_Writer;
		private string m_LastError = "";

		public clsSendMailStandIn()
		{
			m_ConnectionPoint = new ConnectionPoint(this);
			// The runtime serves a COM object's events through the provider that ComEventInterface
			// names, built with the object as its connection point container; so does this.
			ComEventInterfaceAttribute source = (ComEventInterfaceAttribute)typeof(__clsSendMail_Event).GetCustomAttributes(typeof(ComEventInterfaceAttribute), false)[0];
			m_Events = (__clsSendMail_Event)Activator.CreateInstance(source.EventProvider, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { this }, null);
		}

		public event __clsSendMail_SendSuccesfulEventHandler SendSuccesful { add { m_Events.SendSuccesful += value; } remove { m_Events.SendSuccesful -= value; } }
		public event __clsSendMail_SendFailedEventHandler SendFailed { add { m_Events.SendFailed += value; } remove { m_Events.SendFailed -= value; } }
		public event __clsSendMail_StatusEventHandler Status { add { m_Events.Status += value; } remove { m_Events.Status -= value; } }
		public event __clsSendMail_ProgressEventHandler Progress { add { m_Events.Progress += value; } remove { m_Events.Progress -= value; } }

		public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
		{
			if (riid != typeof(__clsSendMail).GUID)
			{
				throw new COMException("No connection point for " + riid, CONNECT_E_NOCONNECTION);
			}
			// Handed out as the component's is, through a COM wrapper, so that the provider's
			// Marshal.ReleaseComObject on it works under Mono too.
			IntPtr unknown = Marshal.GetIUnknownForObject(m_ConnectionPoint);
			ppCP = (IConnectionPoint)Marshal.GetTypedObjectForIUnknown(unknown, typeof(object).Assembly.GetType("System.__ComObject"));
			Marshal.Release(unknown);
		}

		public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
		{
			throw new NotSupportedException();
		}

		public string get_SMTPHost()
		{
			return m_SMTPHost;
		}

		public void set_SMTPHost(ref string p0)
		{
			m_SMTPHost = p0 ?? "";
		}

		public string get_POP3Host()
		{
			return m_POP3Host;
		}

		public void set_POP3Host(ref string p0)
		{
			m_POP3Host = p0 ?? "";
		}

		/// <summary>Opens TCP to SMTPHost on port 25 and reports the greeting through Status.</summary>
		public bool Connect()
		{
			if (m_Client != null)
			{
				return true;
			}
			if (m_SMTPHost == "")
			{
				m_LastError = "No SMTP host is set.";
				return false;
			}
			RaiseStatus("Connecting to " + m_SMTPHost);
			try
			{
				m_Client = new TcpClient(m_SMTPHost, 25);
				m_Reader = new StreamReader(m_Client.GetStream(), Encoding.ASCII);
				m_Writer = new StreamWriter(m_Client.GetStream(), Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
				if (Reply("220"))
				{
					return true;
				}
			}
			catch (Exception ex) when (ex is SocketException || ex is IOException)
			{
				m_LastError = ex.Message;
			}
			Disconnect();
			return false;
		}

		public void Send()
		{
			RaiseProgress(0);
			// Send only greets with HELO and then quits. No MAIL FROM, RCPT TO or DATA is written,
			// so no message leaves here, unlike the component, whose Send delivers the message it
			// was given.
			bool sent = Connect()
				&& Command("HELO " + Dns.GetHostName(), "250")
				&& Progressed(50)
				&& Command("QUIT", "221");
			Disconnect();
			if (sent)
			{
				RaiseProgress(100);
				Raise(sink => sink.SendSuccesful());
			}
			else
			{
				string explanation = m_LastError;
				Raise(sink => sink.SendFailed(ref explanation));
			}
		}

		public void Disconnect()
		{
			if (m_Client != null)
			{
				m_Client.Close();
				m_Client = null;
			}
		}

		public void Shutdown()
		{
			Disconnect();
		}

		public object IsValidEmailAddress(ref string AddressString)
		{
			try
			{
				return new MailAddress(AddressString).Address == AddressString;
			}
			catch (Exception ex) when (ex is FormatException || ex is ArgumentException)
			{
				return false;
			}
		}

		public bool Ping(ref string Address, ref string RoundTripTime, ref string DataSize, ref bool DataMatch)
		{
			byte[] data = Encoding.ASCII.GetBytes("vbSendMail ping");
			PingReply reply;
			try
			{
				reply = new Ping().Send(Address, 2000, data);
			}
			catch (SocketException)
			{
				return false;
			}
			if (reply.Status != IPStatus.Success)
			{
				return false;
			}
			RoundTripTime = reply.RoundtripTime.ToString();
			DataSize = reply.Buffer.Length.ToString();
			DataMatch = reply.Buffer.SequenceEqual(data);
			return true;
		}

		public string GetIPHost()
		{
			return Dns.GetHostName();
		}

		public string GetIPAddress(ref string sHostName)
		{
			try
			{
				return Dns.GetHostAddresses(sHostName).First(a => a.AddressFamily == AddressFamily.InterNetwork).ToString();
			}
			catch (SocketException)
			{
				return "";
			}
		}

		public string GetContentType(string strFile, ref string strDefault)
		{
			string type = System.Web.MimeMapping.GetMimeMapping(strFile);
			return type == "application/octet-stream" ? strDefault : type;
		}

		/// <summary>Answers the exchange with the lowest preference, or "" when there is none.</summary>
		public string MXQuery(ref string IPDomain)
		{
			try
			{
				IDnsQueryResponse response = new LookupClient().Query(IPDomain, QueryType.MX);
				DnsClient.Protocol.MxRecord best = response.Answers.MxRecords().OrderBy(mx => mx.Preference).FirstOrDefault();
				return best == null ? "" : best.Exchange.Value.TrimEnd('.');
			}
			catch (DnsResponseException)
			{
				return "";
			}
		}

		public string DecodeBase64String(string str2Decode)
		{
			return Encoding.Default.GetString(Convert.FromBase64String(str2Decode));
		}

		private bool Progressed(int percent)
		{
			RaiseProgress(percent);
			return true;
		}

		private bool Command(string line, string expected)
		{
			m_Writer.WriteLine(line);
			return Reply(expected);
		}

		/// <summary>Reads one reply, multi-line ones whole, reports each line through Status.</summary>
		private bool Reply(string expected)
		{
			string line;
			do
			{
				line = m_Reader.ReadLine();
				if (line == null)
				{
					m_LastError = "The SMTP server closed the connection.";
					return false;
				}
				RaiseStatus(line);
			} while (line.Length > 3 && line[3] == '-');
			if (!line.StartsWith(expected))
			{
				m_LastError = line;
				return false;
			}
			return true;
		}

		private void RaiseStatus(string status)
		{
			Raise(sink => sink.Status(ref status));
		}

		private void RaiseProgress(int percent)
		{
			Raise(sink => sink.Progress(ref percent));
		}

		/// <summary>Calls every advised sink in turn; a by-ref argument passes on what each one leaves.</summary>
		private void Raise(Action<__clsSendMail> call)
		{
			foreach (__clsSendMail sink in m_ConnectionPoint.Sinks())
			{
				call(sink);
			}
		}

		/// <summary>The component's connection point for __clsSendMail: advised sinks by cookie.</summary>
		[ComVisible(true)]
		public sealed class ConnectionPoint : IConnectionPoint
		{
			private readonly IConnectionPointContainer m_Container;
			private readonly SortedDictionary<int, __clsSendMail> m_Sinks = new SortedDictionary<int, __clsSendMail>();
			private int m_NextCookie = 1;

			internal ConnectionPoint(IConnectionPointContainer container)
			{
				m_Container = container;
			}

			internal __clsSendMail[] Sinks()
			{
				lock (m_Sinks)
				{
					return m_Sinks.Values.ToArray();
				}
			}

			public void Advise(object pUnkSink, out int pdwCookie)
			{
				lock (m_Sinks)
				{
					pdwCookie = m_NextCookie++;
					m_Sinks.Add(pdwCookie, (__clsSendMail)pUnkSink);
				}
			}

			public void Unadvise(int dwCookie)
			{
				lock (m_Sinks)
				{
					if (!m_Sinks.Remove(dwCookie))
					{
						throw new COMException("No connection for cookie " + dwCookie, CONNECT_E_NOCONNECTION);
					}
				}
			}

			public void GetConnectionInterface(out Guid pIID)
			{
				pIID = typeof(__clsSendMail).GUID;
			}

			public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
			{
				ppCPC = m_Container;
			}

			public void EnumConnections(out IEnumConnections ppEnum)
			{
				throw new NotSupportedException();
			}
		}
	}
}
