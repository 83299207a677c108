/*
 * Debounces an action: each DeferAction call restarts a one-shot timer of MinimumDeferTime, so the
 * action runs once calls stop for that long. A Stopwatch measures time since the first deferred
 * call, and once it passes MaximumDeferTime the next call runs the action at once. Timer expiry
 * and forced runs both go through InvokeAction, which resets the stopwatch and timer before
 * invoking.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Timers;
using Timer = System.Timers.Timer;

namespace Valrefen.Core
{
    public class DeferredActionHandler
    {
        #region  CONSTRUCTORS

        public DeferredActionHandler(TimeSpan minimumDeferTime, TimeSpan maximumDeferTime) : this(minimumDeferTime, maximumDeferTime, null, null)
        {
        }

        public DeferredActionHandler(TimeSpan minimumDeferTime, TimeSpan maximumDeferTime, ISynchronizeInvoke synchronizingObject) : this(minimumDeferTime, maximumDeferTime, synchronizingObject, null)
        {
        }

        public DeferredActionHandler(TimeSpan minimumDeferTime, TimeSpan maximumDeferTime, Action action) : this(minimumDeferTime, maximumDeferTime, null, action)
        {
        }

        public DeferredActionHandler(TimeSpan minimumDeferTime, TimeSpan maximumDeferTime, ISynchronizeInvoke synchronizingObject, Action action)
        {
            MinimumDeferTime = minimumDeferTime;
            MaximumDeferTime = maximumDeferTime;
            Action = action;
            Watch = new Stopwatch();
            // AutoReset false makes the timer fire once per Start. Interval must be greater than
            // zero, so a zero or negative minimum throws here. With a synchronizing object,
            // Elapsed is marshalled onto that object's thread.
            Timer = new Timer { Enabled = false, AutoReset = false, Interval = minimumDeferTime.TotalMilliseconds, SynchronizingObject = synchronizingObject };
        }

        #endregion

        #region  PROPERTIES

        public TimeSpan MinimumDeferTime { get; }

        public TimeSpan MaximumDeferTime { get; }

        public System.Action Action { get; private set; }

        private readonly Stopwatch Watch;

        private System.Timers.Timer _Timer;

        /// <summary>
        /// The setter moves the Elapsed subscription from the old timer to the new one and is
        /// locked on this instance.
        /// </summary>
        private System.Timers.Timer Timer {
            [DebuggerNonUserCode]
            get
            {
                return _Timer;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode]
            set
            {
                if (_Timer != null)
                {
                    _Timer.Elapsed -= Timer_Elapsed;
                }

                _Timer = value;
                if (value != null)
                {
                    _Timer.Elapsed += Timer_Elapsed;
                }
            }
        }
        #endregion

        #region  EVENT HANDLERS

        private void Timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            InvokeAction();
        }
        #endregion

        #region  METHODS

        public void DeferAction(Action action)
        {
            // Replaces any earlier action, so only the last one passed runs.
            Action = action;
            DeferAction();
        }

        public void DeferAction()
        {
            if (Watch.IsRunning)
            {
                // The maximum is only checked when a call arrives; for example, with 200 ms
                // minimum and 1 s maximum and calls every 100 ms, the first call after 1 s runs
                // the action on the caller's thread.
                if (Watch.Elapsed > MaximumDeferTime)
                {
                    //Time has elapsed beyond the maximum deferment, so invoke the event handler immediately.
                    InvokeAction();
                }
                else
                {
                    // Stop then Start restarts the full minimum interval from now.
                    Timer.Stop();
                    Timer.Start();
                }
            }
            else
            {
                // First call of a burst: start measuring toward the maximum and arm the timer.
                Watch.Start();
                Timer.Start();
            }
        }

        private void InvokeAction()
        {
            // Resetting the stopwatch makes the next DeferAction start a new burst.
            Watch.Reset();
            Timer.Stop();
            if (Action != null)
            {
                Action.Invoke();
            }
        }
        #endregion
    }

}
