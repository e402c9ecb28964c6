using System;
using System.Diagnostics;

namespace Zendaren.Components {
    /// <summary>
    /// Writes trace messages through System.Diagnostics.Trace when the switch allows them.
    /// The switch "Zendaren.Components.Tracing" is set in the program's config file
    /// (system.diagnostics/switches); it is off when the file does not name it.
    /// </summary>
    public class Tracing {
        public static readonly TraceSwitch ts = new TraceSwitch("Zendaren.Components.Tracing", "Zendaren.Components tracing");
        private static readonly Tracing instance = new Tracing();

        private Tracing() {
        }

        public static Tracing Instance {
            get { return instance; }
        }

        public void Trace(bool condition, string message) {
            System.Diagnostics.Trace.WriteLineIf(condition, message, ts.DisplayName);
        }

        public void Trace(bool condition, Exception exception) {
            if (exception != null) {
                Trace(condition, exception.ToString());
            }
        }
    }
}
