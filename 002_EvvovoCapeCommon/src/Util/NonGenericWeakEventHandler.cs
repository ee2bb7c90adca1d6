using System;

namespace Evvovo.Cape.Common.Util
{
    /// <summary>
    /// An event subscription that holds its listener weakly, made by
    /// <see cref="WeakEventHandler{TEventArgs}.Register"/>.
    /// </summary>
    public sealed class WeakEventHandler
    {
        internal readonly WeakReference listeningReference;
        internal Action deregisterCode;

        internal WeakEventHandler(object listeningObject)
        {
            this.listeningReference = new WeakReference(listeningObject);
        }

        /// <summary>
        /// Removes the handler from the event source; later calls do nothing.
        /// </summary>
        public void Deregister()
        {
            var code = System.Threading.Interlocked.Exchange(ref this.deregisterCode, null);
            if (code != null)
            {
                code();
            }
        }

        /// <summary>
        /// A delegate must be given and must not capture state: a closure could hold the listener
        /// strongly and defeat the weak reference.
        /// </summary>
        internal static void VerifyDelegate(Delegate d, string paramName)
        {
            if (d == null)
            {
                throw new ArgumentNullException(paramName);
            }
            var target = d.Target;
            if ((target != null)
                && target.GetType().IsDefined(typeof(System.Runtime.CompilerServices.CompilerGeneratedAttribute), false)
                && (target.GetType().GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic).Length > 0))
            {
                throw new ArgumentException("The delegate must not capture variables.", paramName);
            }
        }
    }
}
