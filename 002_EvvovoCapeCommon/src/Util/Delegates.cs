/*
 * Declares an internal bool-returning delegate over a weakly referenced target and event data.
 */
namespace Evvovo.Cape.Common.Util
{
    using System;

    internal delegate bool ForwarderDelegate(WeakReference target, object sender, EventArgs e);
}
