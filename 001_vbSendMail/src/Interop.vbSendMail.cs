/*
 * Exposes a COM mail component to .NET and carries its events back. Calls go out through the dual
 * interface and its coclass, which forward property gets and sets and methods such as Send,
 * Connect, Ping and MXQuery to the COM object by dispatch ID. Events come back through the
 * provider. When a .NET handler is attached to SendSuccesful, SendFailed, Status or Progress, it
 * finds the object's connection point for the source interface, wraps the delegate in a new sink
 * helper and registers that sink with Advise, keeping the returned cookie. The COM object then
 * calls the sink, which forwards to its delegate. Removing the last handler, or calling Dispose,
 * unadvises and releases the connection point, and the next add connects again; add, remove and
 * Dispose all run under a monitor lock on the provider.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Threading;
using System.Runtime.CompilerServices;

namespace vbSendMail
{
	/// <summary>
	/// Each add_ method creates one of these sinks and advises it for the whole source interface,
	/// so the COM object calls all four methods on every sink. Each sink has only one delegate set,
	/// and the null checks make it ignore the other three events.
	/// </summary>
	[TypeLibType(TypeLibTypeFlags.FHidden), ClassInterface(ClassInterfaceType.None)]
	public sealed class __clsSendMail_SinkHelper : __clsSendMail
	{
		public __clsSendMail_SendSuccesfulEventHandler m_SendSuccesfulDelegate;
		public __clsSendMail_SendFailedEventHandler m_SendFailedDelegate;
		public __clsSendMail_StatusEventHandler m_StatusDelegate;
		public __clsSendMail_ProgressEventHandler m_ProgressDelegate;
		/// <summary>
		/// Cookie returned by Advise for this sink; Unadvise needs it to detach exactly this sink
		/// in the remove_ methods and in Dispose.
		/// </summary>
		public int m_dwCookie;

		public void SendSuccesful()
		{
			if (m_SendSuccesfulDelegate != null)
			{
				m_SendSuccesfulDelegate();
				return;
			}
		}

		/// <summary>
		/// The explanation is passed by reference, and the source interface marshals it in and out,
		/// so a handler can replace the text the COM object sees after the call.
		/// </summary>
		public void SendFailed(ref string Explanation)
		{
			if (m_SendFailedDelegate != null)
			{
				m_SendFailedDelegate(ref Explanation);
				return;
			}
		}

		public void Status(ref string Status)
		{
			if (m_StatusDelegate != null)
			{
				m_StatusDelegate(ref Status);
				return;
			}
		}

		/// <summary>
		/// Same forwarding as the other sink methods; a handler may overwrite the percentage, since
		/// it is marshalled in and out.
		/// </summary>
		public void Progress(ref int PercentComplete)
		{
			if (m_ProgressDelegate != null)
			{
				m_ProgressDelegate(ref PercentComplete);
				return;
			}
		}

		/// <summary>
		/// Only the provider creates sinks, and it sets the cookie and one delegate right after
		/// Advise.
		/// </summary>
		internal __clsSendMail_SinkHelper()
		{
			m_dwCookie = 0;
			m_SendSuccesfulDelegate = null;
			m_SendFailedDelegate = null;
			m_StatusDelegate = null;
			m_ProgressDelegate = null;
		}
	}

	/// <summary>
	/// The runtime creates this provider through the ComEventInterface attribute on the event
	/// interface, passing the COM object as the connection point container.
	/// </summary>
	internal sealed class __clsSendMail_EventProvider : __clsSendMail_Event, IDisposable
	{
		/// <summary>
		/// Set only in the constructor; the cast throws if the COM object does not support
		/// connection points.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// One sink helper per attached handler, across all four events. It is null before the
		/// first add and again after the last removal or Dispose.
		/// </summary>
		private ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null means no connection is held; the add_ methods test it to decide whether to call
		/// Init first.
		/// </summary>
		private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

		/// <summary>
		/// Called only while no connection point is held. It locates the point for the source
		/// interface and starts an empty sink list, so both fields become non-null together.
		/// </summary>
		private void Init()
		{
			System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
			// The IID of the __clsSendMail source interface declared below, whose connection point
			// carries the events.
			Guid riid = typeof(__clsSendMail).GUID;
			m_ConnectionPointContainer.FindConnectionPoint(ref riid, out pCP);
			m_ConnectionPoint = pCP;
			m_aEventSinkHelpers = new ArrayList();
		}

		/// <summary>
		/// Every call advises a fresh sink, even for a delegate already attached. Adding the same
		/// handler twice therefore gives two sinks, and it runs twice per event. If Advise throws,
		/// the sink is never listed, and the finally block still releases the lock.
		/// </summary>
		public void add_SendSuccesful(__clsSendMail_SendSuccesfulEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				int dwCookie = 0;
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__clsSendMail_SinkHelper pSinkHelper = new __clsSendMail_SinkHelper();
				m_ConnectionPoint.Advise(pSinkHelper, out dwCookie);
				pSinkHelper.m_dwCookie = dwCookie;
				pSinkHelper.m_SendSuccesfulDelegate = value;

				m_aEventSinkHelpers.Add(pSinkHelper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		/// <summary>
		/// Removes only the first sink whose SendSuccesful delegate equals the value, so a handler
		/// added twice needs two removals; an unknown handler changes nothing. nCount is the count
		/// before RemoveAt, so nCount &lt;= 1 means the list is now empty. Example: with two sinks,
		/// the first removal sees nCount 2 and keeps the connection; the second sees nCount 1,
		/// releases the connection point and nulls both fields.
		/// </summary>
		public void remove_SendSuccesful(__clsSendMail_SendSuccesfulEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int nCount = m_aEventSinkHelpers.Count;
					for (int nIndex = 0; nIndex < nCount; nIndex++)
					{
						__clsSendMail_SinkHelper pSinkHelper = (__clsSendMail_SinkHelper)m_aEventSinkHelpers[nIndex];
						// Sinks created for other events have null here, so they are skipped
						// rather than compared.
						if (pSinkHelper.m_SendSuccesfulDelegate != null && pSinkHelper.m_SendSuccesfulDelegate.Equals(value))
						{
							m_aEventSinkHelpers.RemoveAt(nIndex);
							m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
							if (nCount <= 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							// The loop must stop here, because RemoveAt has shifted the later
							// items and nCount no longer matches the list.
							break;
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		/// <summary>
		/// Same steps as add_SendSuccesful, with the handler stored in the sink's SendFailed slot.
		/// </summary>
		public void add_SendFailed(__clsSendMail_SendFailedEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				int dwCookie = 0;
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__clsSendMail_SinkHelper pSinkHelper = new __clsSendMail_SinkHelper();
				m_ConnectionPoint.Advise(pSinkHelper, out dwCookie);
				pSinkHelper.m_dwCookie = dwCookie;
				pSinkHelper.m_SendFailedDelegate = value;

				m_aEventSinkHelpers.Add(pSinkHelper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		/// <summary>
		/// Same search and release rule as remove_SendSuccesful, matching on the SendFailed slot
		/// only.
		/// </summary>
		public void remove_SendFailed(__clsSendMail_SendFailedEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int nCount = m_aEventSinkHelpers.Count;
					for (int nIndex = 0; nIndex < nCount; nIndex++)
					{
						__clsSendMail_SinkHelper pSinkHelper = (__clsSendMail_SinkHelper)m_aEventSinkHelpers[nIndex];
						if (pSinkHelper.m_SendFailedDelegate != null && pSinkHelper.m_SendFailedDelegate.Equals(value))
						{
							m_aEventSinkHelpers.RemoveAt(nIndex);
							m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
							if (nCount <= 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		/// <summary>
		/// Same steps as add_SendSuccesful, with the handler stored in the Status slot.
		/// </summary>
		public void add_Status(__clsSendMail_StatusEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				int dwCookie = 0;
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__clsSendMail_SinkHelper pSinkHelper = new __clsSendMail_SinkHelper();
				m_ConnectionPoint.Advise(pSinkHelper, out dwCookie);
				pSinkHelper.m_dwCookie = dwCookie;
				pSinkHelper.m_StatusDelegate = value;

				m_aEventSinkHelpers.Add(pSinkHelper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		/// <summary>
		/// Same search and release rule as remove_SendSuccesful, matching on the Status slot only.
		/// </summary>
		public void remove_Status(__clsSendMail_StatusEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int nCount = m_aEventSinkHelpers.Count;
					for (int nIndex = 0; nIndex < nCount; nIndex++)
					{
						__clsSendMail_SinkHelper pSinkHelper = (__clsSendMail_SinkHelper)m_aEventSinkHelpers[nIndex];
						if (pSinkHelper.m_StatusDelegate != null && pSinkHelper.m_StatusDelegate.Equals(value))
						{
							m_aEventSinkHelpers.RemoveAt(nIndex);
							m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
							if (nCount <= 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		/// <summary>
		/// Same steps as add_SendSuccesful, with the handler stored in the Progress slot.
		/// </summary>
		public void add_Progress(__clsSendMail_ProgressEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				int dwCookie = 0;
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__clsSendMail_SinkHelper pSinkHelper = new __clsSendMail_SinkHelper();
				m_ConnectionPoint.Advise(pSinkHelper, out dwCookie);
				pSinkHelper.m_dwCookie = dwCookie;
				pSinkHelper.m_ProgressDelegate = value;

				m_aEventSinkHelpers.Add(pSinkHelper);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		/// <summary>
		/// Same search and release rule as remove_SendSuccesful, matching on the Progress slot
		/// only.
		/// </summary>
		public void remove_Progress(__clsSendMail_ProgressEventHandler value)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int nCount = m_aEventSinkHelpers.Count;
					for (int nIndex = 0; nIndex < nCount; nIndex++)
					{
						__clsSendMail_SinkHelper pSinkHelper = (__clsSendMail_SinkHelper)m_aEventSinkHelpers[nIndex];
						if (pSinkHelper.m_ProgressDelegate != null && pSinkHelper.m_ProgressDelegate.Equals(value))
						{
							m_aEventSinkHelpers.RemoveAt(nIndex);
							m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
							if (nCount <= 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}
		/// <summary>
		/// These explicit event implementations route += and -= on the event interface to the
		/// matching add_ and remove_ methods.
		/// </summary>
		event __clsSendMail_SendSuccesfulEventHandler __clsSendMail_Event.SendSuccesful { add { add_SendSuccesful(value); } remove { remove_SendSuccesful(value); } }
		event __clsSendMail_SendFailedEventHandler __clsSendMail_Event.SendFailed { add { add_SendFailed(value); } remove { remove_SendFailed(value); } }
		event __clsSendMail_StatusEventHandler __clsSendMail_Event.Status { add { add_Status(value); } remove { remove_Status(value); } }
		event __clsSendMail_ProgressEventHandler __clsSendMail_Event.Progress { add { add_Progress(value); } remove { remove_Progress(value); } }
		/// <summary>
		/// Only stores the container; no connection point is looked up until the first handler is
		/// added.
		/// </summary>
		public __clsSendMail_EventProvider(object connectionPointContainer)
		{
			m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)connectionPointContainer;
		}

		/// <summary>
		/// When a connection is held, every listed sink is unadvised by its cookie before the point
		/// is released, so the COM object holds no sinks afterwards. With no handlers attached
		/// there is nothing to undo. A later add starts a new connection.
		/// </summary>
		public void Dispose()
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint != null)
				{
					int nCount = m_aEventSinkHelpers.Count;
					for (int nIndex = 0; nIndex < nCount; nIndex++)
					{
						m_ConnectionPoint.Unadvise(((__clsSendMail_SinkHelper)m_aEventSinkHelpers[nIndex]).m_dwCookie);
					}
					Marshal.ReleaseComObject(m_ConnectionPoint);
					m_ConnectionPoint = null;
					m_aEventSinkHelpers = null;
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
			GC.SuppressFinalize(this);
		}
	}
	/// <summary>
	/// Integer values passed to the COM component as they stand, so they must not be renumbered.
	/// </summary>
	[Guid("95FAF496-3FB1-11D4-B1B5-00105AA5CCFF")]
	public enum ENCODE_METHOD : int
	{
		MIME_ENCODE = 0,
		UU_ENCODE = 1
	}
	/// <summary>
	/// The values are not consecutive (1, 3, 5) and reach the component unchanged; casting another
	/// int to this type compiles and passes that raw number.
	/// </summary>
	[Guid("E75CCCE7-194E-4F94-B957-633578D1112E")]
	public enum MAIL_PRIORITY : int
	{
		HIGH_PRIORITY = 1,
		NORMAL_PRIORITY = 3,
		LOW_PRIORITY = 5
	}
	[Guid("95FAF494-3FB1-11D4-B1B5-00105AA5CCFF")]
	public enum VALIDATE_HOST_METHOD : int
	{
		VALIDATE_HOST_NONE = 0,
		VALIDATE_HOST_SYNTAX = 1,
		VALIDATE_HOST_PING = 2,
		VALIDATE_HOST_DNS = 3
	}
	[Guid("95FAF495-3FB1-11D4-B1B5-00105AA5CCFF")]
	public enum VALIDATE_METHOD : int
	{
		VALIDATE_NONE = 0,
		VALIDATE_SYNTAX = 1
	}
	/// <summary>
	/// Source interface that the COM object calls through IDispatch with DispIds 1 to 4. The sink
	/// helper implements it, and its GUID is the IID that Init uses to find the connection point.
	/// </summary>
	[Guid("60678E4B-98F4-4F62-9FF7-2F6D77CF434B")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[ComImport]
	public interface __clsSendMail
	{
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
		void SendSuccesful();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
		void SendFailed([In][Out][MarshalAs(UnmanagedType.BStr)] ref string Explanation);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
		void Status([In][Out][MarshalAs(UnmanagedType.BStr)] ref string Status);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(4)]
		void Progress([In][Out] ref int PercentComplete);
	}

	/// <summary>
	/// The ComEventInterface attribute ties these .NET events to the source interface and names the
	/// provider type that backs them.
	/// </summary>
	[ComEventInterface(typeof(__clsSendMail), typeof(__clsSendMail_EventProvider)), ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden)]
	public interface __clsSendMail_Event
	{
		event __clsSendMail_SendSuccesfulEventHandler SendSuccesful;
		event __clsSendMail_SendFailedEventHandler SendFailed;
		event __clsSendMail_StatusEventHandler Status;
		event __clsSendMail_ProgressEventHandler Progress;
	}

	/// <summary>
	/// Like the other handler types below, its parameter is by reference so the handler's change
	/// flows back through the sink to the COM caller.
	/// </summary>
	[ComVisible(false)]
	public delegate void __clsSendMail_ProgressEventHandler([In][Out] ref int PercentComplete);

	[ComVisible(false)]
	public delegate void __clsSendMail_SendFailedEventHandler([MarshalAs(UnmanagedType.BStr), In, Out] ref string Explanation);

	[ComVisible(false)]
	public delegate void __clsSendMail_SendSuccesfulEventHandler();

	[ComVisible(false)]
	public delegate void __clsSendMail_StatusEventHandler([MarshalAs(UnmanagedType.BStr), In, Out] ref string Status);
	/// <summary>
	/// Dual interface of the mail component; the DispIds must match its type library. Each get_ and
	/// set_ pair shares one DispId, 0x6803000D for SMTPHost and 0x6803004D for POP3Host, so they
	/// act as the get and put of one property.
	/// </summary>
	[Guid("909E85D1-A062-4952-9FC0-B84367BB3F74")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	[ComImport]
	public interface _clsSendMail
	{
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001A)]
		void Shutdown();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803000D), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_SMTPHost();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803000D), SpecialName]
		void set_SMTPHost([MarshalAs(UnmanagedType.BStr), Out, In] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001D)]
		void Send();
		/// <summary>
		/// The result comes back as a VARIANT boxed in object, so callers must inspect or cast it.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001F)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object IsValidEmailAddress([Out, MarshalAs(UnmanagedType.BStr), In] ref string AddressString);
		/// <summary>
		/// The three optional parameters default to empty strings and false when omitted. All are
		/// by reference and marshalled in and out, so the component can return values through them
		/// alongside the bool result.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030028)]
		bool Ping([MarshalAs(UnmanagedType.BStr), Out, In] ref string Address, [In, MarshalAs(UnmanagedType.BStr), Out, DefaultParameterValue(""), Optional] ref string RoundTripTime, [In, MarshalAs(UnmanagedType.BStr), Out, DefaultParameterValue(""), Optional] ref string DataSize, [In, Out, DefaultParameterValue(false), Optional] ref bool DataMatch);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002A)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetIPHost();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002B)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetIPAddress([MarshalAs(UnmanagedType.BStr), Out, In] ref string sHostName);
		/// <summary>
		/// strFile is passed in only. When strDefault is omitted, it is "application/octet-stream".
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030040)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string GetContentType([In, MarshalAs(UnmanagedType.BStr)] string strFile, [In, Out, MarshalAs(UnmanagedType.BStr), DefaultParameterValue("application/octet-stream"), Optional] ref string strDefault);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030047)]
		bool Connect();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030048)]
		void Disconnect();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003004B)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string MXQuery([In, MarshalAs(UnmanagedType.BStr), Out, DefaultParameterValue(""), Optional] ref string IPDomain);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803004D), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_POP3Host();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803004D), SpecialName]
		void set_POP3Host([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030055)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string DecodeBase64String([MarshalAs(UnmanagedType.BStr), In] string str2Decode);
	}

	/// <summary>
	/// Shares the GUID of the dual interface, and the CoClass attribute makes new clsSendMail() in
	/// C# create a clsSendMailClass.
	/// </summary>
	[ComImport, Guid("909E85D1-A062-4952-9FC0-B84367BB3F74"), CoClass(typeof(clsSendMailClass))]
	public interface clsSendMail : _clsSendMail, __clsSendMail_Event
	{
	}

	/// <summary>
	/// ComSourceInterfaces names the source interface the runtime uses for the events. Every extern
	/// member forwards to the COM object by the DispId on it.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("vbSendMail.__clsSendMail\0\0"), Guid("332B82DC-3ED6-11D4-B1B5-00105AA5CCFF"), ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class clsSendMailClass : _clsSendMail, clsSendMail, __clsSendMail_Event
	{
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001A)]
		public virtual extern void Shutdown();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803000D), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_SMTPHost();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803000D), SpecialName]
		public virtual extern void set_SMTPHost([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001D)]
		public virtual extern void Send();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001F)]
		[return: MarshalAs(UnmanagedType.Struct)]
		public virtual extern object IsValidEmailAddress([MarshalAs(UnmanagedType.BStr), Out, In] ref string AddressString);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030028)]
		public virtual extern bool Ping([MarshalAs(UnmanagedType.BStr), Out, In] ref string Address, [DefaultParameterValue(""), In, Out, Optional, MarshalAs(UnmanagedType.BStr)] ref string RoundTripTime, [DefaultParameterValue(""), In, Out, Optional, MarshalAs(UnmanagedType.BStr)] ref string DataSize, [DefaultParameterValue(false), In, Out, Optional] ref bool DataMatch);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002A)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetIPHost();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002B)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetIPAddress([MarshalAs(UnmanagedType.BStr), Out, In] ref string sHostName);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030040)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetContentType([In, MarshalAs(UnmanagedType.BStr)] string strFile, [MarshalAs(UnmanagedType.BStr), DefaultParameterValue("application/octet-stream"), Optional, In, Out] ref string strDefault);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030047)]
		public virtual extern bool Connect();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030048)]
		public virtual extern void Disconnect();
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003004B)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string MXQuery([MarshalAs(UnmanagedType.BStr), Out, In, DefaultParameterValue(""), Optional] ref string IPDomain);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803004D), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_POP3Host();
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803004D)]
		public virtual extern void set_POP3Host([Out, MarshalAs(UnmanagedType.BStr), In] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030055)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string DecodeBase64String([In, MarshalAs(UnmanagedType.BStr)] string str2Decode);
		/// <summary>
		/// These extern events hand += and -= to the runtime, which passes them to the event
		/// provider for the source interface.
		/// </summary>
		public virtual extern event __clsSendMail_SendSuccesfulEventHandler SendSuccesful;
		public virtual extern event __clsSendMail_SendFailedEventHandler SendFailed;
		public virtual extern event __clsSendMail_StatusEventHandler Status;
		public virtual extern event __clsSendMail_ProgressEventHandler Progress;
	}
}
