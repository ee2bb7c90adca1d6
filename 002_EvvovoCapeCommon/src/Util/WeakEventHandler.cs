using System;

namespace Evvovo.Cape.Common.Util
{
    /// <summary>
    /// Provides methods for creating <see cref="WeakEventHandler"/> objects. 
    /// </summary>
    /// <typeparam name="TEventArgs">The type of the event's arguments.</typeparam>
    public static class WeakEventHandler<TEventArgs> where TEventArgs : EventArgs
    {
        /// <summary>
        /// Creates a new <see cref="WeakEventHandler"/> for a given event.
        /// </summary>
        /// <typeparam name="TEventSource">The type of object which raises the event.</typeparam>
        /// <typeparam name="TEventListener">The type of object which is listening to the event.</typeparam>
        /// <param name="senderObject">The object raising the event for which a <see cref="WeakEventHandler"/>
        /// should be attached.</param>
        /// <param name="registerEvent">Delegate which registers <see cref="WeakEventHandler"/> to <paramref name="senderObject"/>.</param>
        /// <param name="deregisterEvent">Delegate which deregisters <see cref="WeakEventHandler"/> from <paramref name="senderObject"/>.
        /// Note that it isn't required to deregister <see cref="WeakEventHandler"/> explicitly.</param>
        /// <param name="listeningObject">Object which is listening on the event and provides a handler.</param>
        /// <param name="forwarderAction">An invokable action which forwards the event to the actual <paramref name="listeningObject"/>.</param>
        /// <returns>An instance of <see cref="WeakEventHandler"/>.</returns>
        public static WeakEventHandler Register<TEventSource, TEventListener>(
            TEventSource senderObject,
            Action<TEventSource, EventHandler<TEventArgs>> registerEvent,
            Action<TEventSource, EventHandler<TEventArgs>> deregisterEvent,
            TEventListener listeningObject,
            Action<TEventListener, object, TEventArgs> forwarderAction)
            where TEventSource : class
            where TEventListener : class
        {
            // Both endpoints are checked first so no delegate is registered with a missing sender
            // or listener.
            if (senderObject == null)
            {
                throw new ArgumentNullException("senderObject");
            }
            if (listeningObject == null)
            {
                throw new ArgumentNullException("listeningObject");
            }

            WeakEventHandler.VerifyDelegate(registerEvent, "registerEvent");
            WeakEventHandler.VerifyDelegate(deregisterEvent, "deregisterEvent");
            WeakEventHandler.VerifyDelegate(forwarderAction, "forwarderAction");
            // The handler holds the listener only through the weak reference inside weh, so the
            // listener can be collected while the sender lives.
            var weh = new WeakEventHandler(listeningObject);
            var eh = MakeDeregisterCodeAndWeakEventHandler(weh, senderObject, deregisterEvent, forwarderAction);
            // Registration happens last, after deregisterCode is set, so a raised event can always
            // deregister itself.
            registerEvent(senderObject, eh);
            return weh;
        }

        private static EventHandler<TEventArgs> MakeDeregisterCodeAndWeakEventHandler<TEventSource, TEventListener>(WeakEventHandler weh,
            TEventSource senderObject,
            Action<TEventSource, EventHandler<TEventArgs>> deregisterEvent,
            Action<TEventListener, object, TEventArgs> forwarderAction)
            where TEventSource : class
            where TEventListener : class
        {
            EventHandler<TEventArgs> weakEventHandler =
                (sender, args) =>
                {
                    // Target becomes null once the listener has been collected.
                    var actualReceiver = (TEventListener)weh.listeningReference.Target;
                    if (actualReceiver != null)
                    {
                        forwarderAction(actualReceiver, sender, args);
                    }
                    else
                    {
                        // The first event raised after the listener is gone removes the handler
                        // from the sender.
                        weh.Deregister();
                    }
                };
            // The lambda keeps the sender alive as long as weh is referenced.
            weh.deregisterCode = () => deregisterEvent(senderObject, weakEventHandler);
            return weakEventHandler;
        }
    }
}
