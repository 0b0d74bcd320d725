/*
 * Creates controls away from the calling thread using factory delegates. It runs them either in
 * sequence on one background thread or each on its own thread. Each control produced is passed to
 * OnControlInitialized, which marks it in InitializedControls under a lock and raises
 * ControlInitialized; the control is disposed once that returns.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Windows.Threading;

namespace WinFormsHelpers.ControlDepenndencyLoader
{
    public class ControlDependenciesBackgroundLoader
    {
        /// <summary>
        /// Counts every factory passed, null ones included, so three factories with one null give 3
        /// here yet at most two ControlInitialized events.
        /// </summary>
        public int ControlsCount { get; set; }

        /// <summary>
        /// Written from loader threads, so writes go through a lock on this dictionary; keys are
        /// disposed right after being added.
        /// </summary>
        public Dictionary<Control, bool> InitializedControls = new Dictionary<Control, bool>();

        private IEnumerable<Func<Control>> createControlFuncs;
        public ControlDependenciesBackgroundLoader(params Func<Control>[] createControlFuncs)
        {
            ControlsCount = createControlFuncs?.Count() ?? 0;
            this.createControlFuncs = createControlFuncs;
        }

        /// <summary>
        /// Returns at once without waiting; false runs factories in the given order on a single
        /// thread, true starts one thread per factory with no set order.
        /// </summary>
        public void StartBackgroundInitialization(bool multiThreading = false)
        {
            if (multiThreading)
            {
                MultiThreadingBackgroundInitialization();
            }
            else
            {
                BackgroundInitialization();
            }
        }

        private void MultiThreadingBackgroundInitialization()
        {
            if (createControlFuncs == null) return;

            foreach (var createControlFunc in createControlFuncs)
            {
                // Background threads do not keep the process alive, so unfinished loading stops
                // when the application exits.
                var thread = new Thread(() => InitializeControlDependencies(createControlFunc))
                {
                    IsBackground = true,
                    Name = "ControlDependenciesLoader",
                };
                thread.Start();
            }
        }

        private void BackgroundInitialization()
        {
            if (createControlFuncs == null) return;

            new Thread(() =>
            {
                foreach (var createControlFunc in createControlFuncs)
                {
                    InitializeControlDependencies(createControlFunc);
                }
            })
            { IsBackground = true, Name = "ControlDependenciesLoader" }.Start();
        }

        private void InitializeControlDependencies(Func<Control> createControlFunc)
        {
            if (createControlFunc == null)
                return;

            // The control is disposed as soon as the event handlers return, so they must not hold
            // on to it.
            using (var control = createControlFunc())
            {
                OnControlInitialized(control);
            }
        }

        public event EventHandler ControlInitialized;
        public void OnControlInitialized(Control control)
        {
            // CurrentDispatcher belongs to the calling thread, so here the delegate runs
            // synchronously on the loader thread, not the UI thread.
            Dispatcher.CurrentDispatcher.Invoke(() =>
            {
                Diagnostics.Debug.Log(control.GetType().Name + ": dependencies loaded...", Diagnostics.Debug.DebugColor.Orange);
                lock (InitializedControls)
                {
                    InitializedControls[control] = true;
                }
                ControlInitialized?.Invoke(this, new EventArgs());
            });
        }
    }
}
