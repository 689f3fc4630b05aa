/*
 * Polls one connection on a background thread. Start launches Loop, and Stop clears the flag and
 * joins the thread. Each pass opens a Master if none is open, then runs every enabled function in
 * list order, recording a per-function error at that function's index. A slave exception marks
 * only its function, while any other exception marks the whole connection as failed and discards
 * the Master so the next pass reopens it. Errors is written here and read from elsewhere, and
 * Start replaces it with a fresh object.
 */
using System;
using System.IO;
using System.Threading;
using Modbus.Device;
using Plugininterface;

namespace Modbus
{
    /// <summary>
    /// The polling loop of one connection: every Loopinterval ms it runs each enabled function and
    /// keeps the connection's and the functions' errors.
    /// </summary>
    public class Modloop
    {
        private readonly MyModbus.ModbusConnection conn;
        private readonly Entry UC;
        private Thread thread;
        /// <summary>
        /// Volatile so the loop thread sees Stop's write without caching the flag.
        /// </summary>
        private volatile bool running;
        public MyModbus.Modbuserror Errors = new MyModbus.Modbuserror();

        public Modloop(MyModbus.ModbusConnection conn, Entry UC)
        {
            this.conn = conn;
            this.UC = UC;
        }

        public void Start()
        {
            // A second Start while running creates no second thread.
            if (running) return;
            running = true;
            Errors = new MyModbus.Modbuserror();
            // A background thread does not keep the process alive if Stop is never called.
            thread = new Thread(Loop) { IsBackground = true };
            thread.Start();
        }

        public void Stop()
        {
            running = false;
            // Blocks until the current pass and its sleep finish, which can take up to
            // Loopinterval plus any pending function timeout.
            if (thread != null) thread.Join();
        }

        private void Loop()
        {
            Master master = null;
            while (running)
            {
                try
                {
                    // After a failure, master is null here, so the connection is reopened on the
                    // next pass.
                    if (master == null) master = conn.intface.Open(conn);
                    // Checking running inside the loop lets Stop cut a long pass short.
                    for (int i = 0; i < conn.Functions.Count && running; i++)
                    {
                        MyModbus.ModbusConnection.ModbusFunction f = conn.Functions[i];
                        if (!f.Enabled) continue;
                        try
                        {
                            conn.intface.Run(master, f, UC);
                            // A successful run clears any earlier error for this function.
                            SetFunctionError(i, 0, "", "");
                        }
                        catch (SlaveException e)
                        {
                            // Caught per function so the remaining functions still run in this
                            // pass.
                            SetFunctionError(i, e.Code, f.Functionname + ": " + f.Functiontype, e.Message);
                        }
                    }
                    SetConnectionError(0, "");
                }
                catch (Exception e)
                {
                    // Any other failure aborts the pass with code 1 and drops the Master so it is
                    // reopened.
                    SetConnectionError(1, e.Message);
                    if (master != null) master.Dispose();
                    master = null;
                }
                // An interval of 0 or less becomes 1 ms, so Sleep never spins at 0, waits forever
                // on -1, or throws on other negatives.
                Thread.Sleep(Math.Max(1, conn.Loopinterval));
            }
            if (master != null) master.Dispose();
        }

        private void SetConnectionError(int code, string text)
        {
            Errors.Connectionerrorcode = code;
            Errors.Connectionerrorstring = text;
        }

        private void SetFunctionError(int i, int code, string line1, string line2)
        {
            lock (Errors.Functionerrors)
            {
                while (Errors.Functionerrors.Count <= i) Errors.Functionerrors.Add(new MyModbus.ModbusFunctionError());
                MyModbus.ModbusFunctionError e = Errors.Functionerrors[i];
                e.Functionerrorcode = code;
                // A nonzero code gives text such as "Exception 2".
                e.Functionerrorstring = code == 0 ? "" : "Exception " + code;
                e.Line1 = line1;
                e.Line2 = line2;
            }
        }
    }
}
