/*
 * Checks that handlers added to and removed from the event interface reach the component's
 * connection point. Each fact subscribes lambdas that append to calls, triggers Send, and compares
 * what was recorded, in order. xUnit builds a new instance of the class for each fact, so every
 * fact starts with a fresh component and an empty list.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using vbSendMail;
using vbSendMail.StandIn;
using Xunit;

// Subscriptions go through __clsSendMail_Event, which reaches the interop's event provider and sink
// helpers over the stand-in component's connection point. A Send with no SMTP host raises
// Progress(0) and then SendFailed, with no network involved.
public class EventProviderTests
{
	private readonly clsSendMailStandIn component = new clsSendMailStandIn();
	private readonly List<string> calls = new List<string>();

	/// <summary>
	/// Typed as the event interface, so each fact subscribes the way interop callers do; the
	/// component's own events forward to the provider it built.
	/// </summary>
	private __clsSendMail_Event Events
	{
		get { return component; }
	}

	[Fact]
	public void HandlerAddedIsCalledWhenTheComponentRaisesTheEvent()
	{
		Events.SendFailed += (ref string explanation) => calls.Add(explanation);

		component.Send();

		Assert.Equal(new[] { "No SMTP host is set." }, calls);
	}

	[Fact]
	public void TwoHandlersAreBothCalledAndRemovingOneLeavesTheOther()
	{
		__clsSendMail_ProgressEventHandler first = (ref int percent) => calls.Add("first " + percent);
		__clsSendMail_ProgressEventHandler second = (ref int percent) => calls.Add("second " + percent);
		Events.Progress += first;
		Events.Progress += second;

		component.Send();
		Events.Progress -= first;
		component.Send();

		// Without a host, Send stops at Connect, so Progress is raised only with 0. Both handlers
		// fire in the order they were added, and after first is removed only second remains.
		Assert.Equal(new[] { "first 0", "second 0", "second 0" }, calls);
	}

	[Fact]
	public void RemovingTheLastHandlerReleasesTheConnectionPointAndALaterAddAdvisesAgain()
	{
		__clsSendMail_SendFailedEventHandler handler = (ref string explanation) => calls.Add("failed");
		Events.SendFailed += handler;
		Events.SendFailed -= handler;

		component.Send();
		Assert.Empty(calls);

		Events.SendFailed += handler;
		component.Send();
		Assert.Equal(new[] { "failed" }, calls);
	}

	[Fact]
	public void RemovingAHandlerNeverAddedDoesNothing()
	{
		Events.Status -= (ref string status) => calls.Add("never added");
		Events.SendFailed += (ref string explanation) => calls.Add("added");
		// This lambda is a new delegate that is not equal to the one added above, so the removal
		// matches nothing and the added handler still runs.
		Events.SendFailed -= (ref string explanation) => calls.Add("never added");

		component.Send();

		Assert.Equal(new[] { "added" }, calls);
	}

	[Fact]
	public void ASendFailedHandlerThatReassignsExplanationChangesWhatTheComponentPassesOn()
	{
		Events.SendFailed += (ref string explanation) => explanation = "rewritten by the first handler";
		Events.SendFailed += (ref string explanation) => calls.Add(explanation);

		component.Send();

		// Raise hands the same explanation variable by ref to each sink in turn, so the second
		// handler sees the text that the first one assigned.
		Assert.Equal(new[] { "rewritten by the first handler" }, calls);
	}

	[Fact]
	public void DisposingTheProviderUnadvisesTheHandlersItStillHolds()
	{
		// The runtime builds the provider that ComEventInterface names over the component, and
		// disposes it when it lets the component go.
		ComEventInterfaceAttribute source = (ComEventInterfaceAttribute)typeof(__clsSendMail_Event).GetCustomAttributes(typeof(ComEventInterfaceAttribute), false)[0];
		__clsSendMail_Event provider = (__clsSendMail_Event)Activator.CreateInstance(source.EventProvider, BindingFlags.Instance | BindingFlags.Public, null, new object[] { component }, null);
		provider.SendFailed += (ref string explanation) => calls.Add("failed");
		provider.Progress += (ref int percent) => calls.Add("progress");

		((IDisposable)provider).Dispose();
		// The component's own provider holds no handlers in this fact, so a recorded call could
		// only come from a sink that this provider left advised.
		component.Send();

		Assert.Empty(calls);
	}
}
