/*
 * Keeps a process-wide stack of EventHandler callbacks and runs them when the application domain
 * unloads or the process exits. The static constructor creates the single instance, and its
 * private constructor subscribes SingletonDomainUnload to both DomainUnload and ProcessExit.
 * AddHandler pushes handlers, and SingletonDomainUnload invokes them, both under one shared static
 * lock. Constrained regions and delegate preparation let the lock release and the handler calls
 * run during shutdown.
 */
using System;
using System.Collections.Generic;
using System.Security;
using System.Threading;
using System.Security.Permissions;
using System.Runtime.ConstrainedExecution;
using System.Runtime.CompilerServices;

namespace CrtImplementationDetails
{
    class ModuleUninitializer : System.Collections.Stack
    {
        /// <summary>
        /// Shared by AddHandler and SingletonDomainUnload, so no handler can be pushed while the
        /// stack is being enumerated.
        /// </summary>
        private static object @lock = new Object();
        internal static ModuleUninitializer _ModuleUninitializer;

        [System.Security.SecuritySafeCritical]
        internal void AddHandler(System.EventHandler handler)
        {
            // Monitor.Enter sets this only once the lock is really acquired, so the finally block
            // exits the monitor only when it was entered.
            bool lockTaken = false;

            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
                RuntimeHelpers.PrepareConstrainedRegions();
                Monitor.Enter(@lock, ref lockTaken);
                // Prepares the handler for constrained execution before it is stored, so it can
                // later be invoked during unload.
                RuntimeHelpers.PrepareDelegate(handler);
                Push(handler);
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(@lock);
                }
            }
        }

        [System.Security.SecurityCritical]
        static ModuleUninitializer()
        {
            _ModuleUninitializer = new ModuleUninitializer();
        }

        [System.Security.SecuritySafeCritical]
        private ModuleUninitializer()
        {
            // One delegate instance serves both events.
            EventHandler handler = new System.EventHandler(SingletonDomainUnload);
            AppDomain.CurrentDomain.DomainUnload += handler;
            AppDomain.CurrentDomain.ProcessExit += handler;
        }

        [System.Security.SecurityCritical]
        [PrePrepareMethod()]
        private void SingletonDomainUnload(object source, EventArgs arguments)
        {
            bool lockTaken = false;

            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
                RuntimeHelpers.PrepareConstrainedRegions();
                Monitor.Enter(@lock, ref lockTaken);
                // Stack enumeration yields the most recently pushed handler first; for example,
                // adding A and then B runs B before A.
                System.Collections.IEnumerator each = this.GetEnumerator();
                try
                {
                    while (each.MoveNext())
                    {
                        ((EventHandler)each.Current).Invoke(source, arguments);
                    }
                }
                finally
                {
                    System.IDisposable disposable = each as System.IDisposable;
                    if (disposable != null) disposable.Dispose();
                }
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(@lock);
                }
            }
        }
    }
}
