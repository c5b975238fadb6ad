using System;
using System.Windows.Forms;
using GarbeNix.UI.Extensibility.Interfaces;
using GarbeNix.UI.Events;
using GarbeNix.UI.Events.Global;
namespace GarbeNix.UI.Extensibility
{
	/// <summary>
	/// Provides the base class for extensibility-style action routers.
	/// This class has the ability to subscribe to global events from an
	/// isolated feature context, and route those events to the client
	/// view using any predicate checks, which the developer can use to
	/// filter what events should be routed to the subscriber.
	/// </summary>
	/// <typeparam name="T">The type of control that is being attached to the provided host.</typeparam>
	public abstract class FeatureActionRouter<T> : ActionRouter<T> where T : Control
	{
		private readonly IFeatureTab host;
		/// <summary>
		/// Provides the constructor for initializing the feature action router.
		/// </summary>
        /// <param name="host">The <see cref="IFeatureTab"/> that is being associated with the provided control.</param>
        /// <param name="control">The control type that is being associated with the host provided.</param>
		protected FeatureActionRouter(IFeatureTab host, T control) : base(control)
		{
			// The host is captured here so every subscription below can check host.Selected at
			// delivery time rather than at subscription time; selection changes after construction
			// are therefore honoured.
			this.host = host;
			// Ribbon refreshes are ignored while another tab is selected, so only the visible tab
			// rebuilds the shared ribbon.
			SubscribeIfActive<RibbonStatusUpdated>(x => host.UpdateRibbonStatus());
			// Status bar messages must both arrive while this tab is selected and carry this
			// host's InstanceKey, so two open tabs of the same feature do not overwrite each
			// other's messages.
			SubscribeIfActiveWithCondition<StatusBarElementMessage>(host.ApplyStatusBarMessage, x => x.InstanceKey == host.InstanceKey);
		}

		/// <summary>
		/// Provides for the underlying host to be accessed by derived classes.
		/// </summary>
		protected IFeatureTab Host
		{
			get { return host; }
		}

		/// <summary>
		/// Used to post an event, if this instance's host is currently selected. Note that
		/// that previous behavior of posting the event regardless of the active tab
		/// was placed into an overload (<see cref="GlobalEventRouter.PostEvent{T}(T)"/>)
		/// </summary>
		/// <typeparam name="TEvent">The event type that must be subscribed to be caught.</typeparam>
		/// <param name="event">The instantiated event object to post.</param>
		public void PostEventIfActive<TEvent>(TEvent @event)
		{
			// Events raised while the tab is not selected are dropped, not queued; callers needing
			// delivery regardless of selection must post through GlobalEventRouter directly.
			if (host.Selected)
			{
				GlobalEventRouter.PostEvent(@event);
			}
		}

		/// <summary>
		/// A subscribe overload for the extension routers that allows you to
		/// specify only one parameter as compared to the standard three, generally
		/// used when you don't need the event data passed.
		/// </summary>
		/// <typeparam name="TEvent">The event type to listen for.</typeparam>
		/// <param name="action">The action to call when the event is recieved.</param>
		[System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Design",
            "CA1004:GenericMethodsShouldProvideTypeParameter",
            Justification = "Type is always needed for this overload")]
		protected void SubscribeIfActive<TEvent>(Action action)
		{
			// The event payload is discarded and the action runs only when the host is selected at
			// the moment the event is delivered.
			SubscribeWithCondition<TEvent>(x => action(), x => host.Selected);
		}

		/// <summary>
		/// A action-only overload for the SubscribeIfActive[WithCondition] many parameter
		/// methods defined in <see cref="ActionRouter{T}"/>.
		/// </summary>
		/// <typeparam name="TEvent">The event type that must be subscribed to be caught.</typeparam>
		/// <param name="action">The action to use for the target action in <see cref="ActionRouter{T}"/>.</param>
		protected void SubscribeIfActive<TEvent>(Action<TEvent> action)
		{
			SubscribeWithCondition(action, x => host.Selected);
		}

		/// <summary>
		/// A variant of the SubscribeWithCondition method that
		/// checks to see if the provider feature context is active
		/// </summary>
		/// <typeparam name="TEvent">The event type that must be subscribed to be caught.</typeparam>
		/// <param name="action">The action to use for the target action in <see cref="ActionRouter{T}"/>.</param>
		/// <param name="condition">The predicate to verify to the target predicate in <see cref="ActionRouter{T}"/>.</param>
		protected void SubscribeIfActiveWithCondition<TEvent>(Action action, Predicate<TEvent> condition)
		{
			// The selection check runs first, so the caller's condition is never evaluated for
			// events arriving while another tab is selected.
			SubscribeWithCondition<TEvent>(x => action(), x => host.Selected && condition(x));
		}

		/// <summary>
		/// A variant of the SubscribeWithCondition method that
		/// checks to see if the provider feature context is active
		/// </summary>
		/// <typeparam name="TEvent">The event type that must be subscribed to be caught.</typeparam>
		/// <param name="action">The action to use for the target action in <see cref="ActionRouter{T}"/>.</param>
		/// <param name="condition">The predicate to verify to the target predicate in <see cref="ActionRouter{T}"/>.</param>
		protected void SubscribeIfActiveWithCondition<TEvent>(Action<TEvent> action, Predicate<TEvent> condition)
		{
			SubscribeWithCondition(action, x => host.Selected && condition(x));
		}
	}
}
