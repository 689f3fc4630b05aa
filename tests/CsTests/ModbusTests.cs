/*
 * Tests the Modbus plug-in against an in-process Modbus TCP slave. Slave listens on a free
 * loopback port, serves function codes 1, 3, 5, 6, 15 and 16 on 100 registers and 100 coils, and
 * can go silent while still counting requests. Configure writes one TCP connection with its
 * functions into the profile before Start; the tests then compare the slave's arrays with the
 * host's modbus register array, or drive the plug-in's tree-based settings form and read its error
 * text. The connection keeps polling on its own, so checks wait with WaitFor instead of reading
 * once.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
    public class ModbusTests
    {
        const string Dll = "Modbus.dll";

        /// <summary>A small Modbus TCP slave on 127.0.0.1 with 100 registers and 100 coils; Silent swallows requests.</summary>
        sealed class Slave : IDisposable
        {
            /// <summary>
            /// Slave addresses run 0 to 99 in both arrays; Answer rejects any request that reaches
            /// past index 99.
            /// </summary>
            public readonly ushort[] Registers = new ushort[100];
            public readonly bool[] Coils = new bool[100];
            /// <summary>
            /// Volatile because the test thread sets it while serving threads read it inside their
            /// loop.
            /// </summary>
            public volatile bool Silent;
            /// <summary>
            /// Incremented with Interlocked from every serving thread, including requests swallowed
            /// while Silent.
            /// </summary>
            public int Requests;
            /// <summary>
            /// Port 0 lets the system choose a free port, which Port reads back once the listener
            /// has started.
            /// </summary>
            readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            public int Port { get { return ((IPEndPoint)listener.LocalEndpoint).Port; } }

            public Slave()
            {
                listener.Start();
                // Accepts connections on a background thread, giving each client its own serving
                // thread; Dispose stops the listener, AcceptTcpClient then throws SocketException,
                // and that ends the loop.
                new Thread(() => { try { while (true) { TcpClient c = listener.AcceptTcpClient(); new Thread(() => Serve(c)) { IsBackground = true }.Start(); } } catch (SocketException) { } }) { IsBackground = true }.Start();
            }

            void Serve(TcpClient c)
            {
                try
                {
                    NetworkStream s = c.GetStream();
                    while (true)
                    {
                        // Bytes 4 and 5 of the 7-byte MBAP header give the length of unit id plus
                        // PDU, so the PDU is that length minus one; a request with length 6 has a
                        // 5-byte PDU.
                        byte[] head = Read(s, 7), pdu = Read(s, ((head[4] << 8) | head[5]) - 1);
                        Interlocked.Increment(ref Requests);
                        // The request is read and counted but never answered, so the client runs
                        // into its timeout.
                        if (Silent) continue;
                        byte[] reply = Answer(pdu);
                        byte[] frame = new byte[7 + reply.Length];
                        // Copying the header keeps the transaction and unit ids the client uses to
                        // match the reply.
                        Array.Copy(head, frame, 7);
                        // The length field is rewritten for the reply as unit id plus reply bytes,
                        // high byte first.
                        frame[4] = (byte)((reply.Length + 1) >> 8); frame[5] = (byte)(reply.Length + 1);
                        reply.CopyTo(frame, 7);
                        s.Write(frame, 0, frame.Length);
                    }
                }
                catch (Exception) { c.Close(); }
            }

            static byte[] Read(NetworkStream s, int n)
            {
                byte[] b = new byte[n];
                // Keeps reading until exactly n bytes have arrived, since one Read may return
                // fewer.
                for (int got = 0; got < n; got += s.Read(b, got, n - got)) if (!s.CanRead) throw new Exception();
                return b;
            }

            byte[] Answer(byte[] p)
            {
                // Every handled request starts with the function code, a 16-bit start address and
                // a 16-bit quantity, or for single writes the value.
                int fc = p[0], a = (p[1] << 8) | p[2], n = (p[3] << 8) | p[4];
                int count = fc == 5 || fc == 6 ? 1 : n;
                // A range past the 100 items returns exception code 2 with the high bit of the
                // function code set; start 95 with count 10 reaches 105 and takes this path.
                if (a + count > 100) return new byte[] { (byte)(fc | 0x80), 2 };
                var r = new List<byte> { (byte)fc };
                switch (fc)
                {
                    case 1:
                        r.Add((byte)((n + 7) / 8));
                        // Coils are packed eight per byte, lowest address in bit 0; reading two
                        // coils from 0 with only Coils[1] set gives byte count 1 and data 0x02.
                        for (int i = 0; i < (n + 7) / 8; i++) r.Add((byte)Enumerable.Range(0, 8).Where(k => i * 8 + k < n && Coils[a + i * 8 + k]).Sum(k => 1 << k));
                        return r.ToArray();
                    case 3:
                        r.Add((byte)(2 * n));
                        // Each register is sent high byte first.
                        for (int i = 0; i < n; i++) { r.Add((byte)(Registers[a + i] >> 8)); r.Add((byte)Registers[a + i]); }
                        return r.ToArray();
                    // Only 0xFF00 turns a coil on; any other value turns it off.
                    case 5: Coils[a] = n == 0xFF00; break;
                    case 6: Registers[a] = (ushort)n; break;
                    // p[5] holds the byte count, so the coil bits start at p[6].
                    case 15: for (int i = 0; i < n; i++) Coils[a + i] = (p[6 + i / 8] & (1 << (i % 8))) != 0; break;
                    case 16: for (int i = 0; i < n; i++) Registers[a + i] = (ushort)((p[6 + 2 * i] << 8) | p[7 + 2 * i]); break;
                    // Function codes not handled above get exception code 1.
                    default: return new byte[] { (byte)(fc | 0x80), 1 };
                }
                // A write is answered by echoing its function code, address and quantity or value.
                return p.Take(5).ToArray();
            }

            public void Dispose() { listener.Stop(); }
        }

        /// <summary>
        /// Each function string reads "enabled,type,slave start register,count,host start
        /// register"; its keys go under C0.F&lt;j&gt;. of one TCP connection to the slave's port,
        /// polled every 20 with a 200 timeout.
        /// </summary>
        static void Configure(HostRun run, int port, params string[] functions)
        {
            var keys = new List<string> { "Connections=1", "C0.Description=Slave", "C0.Enabled=True", "C0.Type=TCP", "C0.Loopinterval=20", "C0.Timeout=200",
                "C0.TCP.IPaddress=127.000.000.001", "C0.TCP.Portnumber=" + port, "C0.Functions=" + functions.Length };
            for (int j = 0; j < functions.Length; j++)
            {
                string[] f = functions[j].Split(',');
                keys.AddRange(new[] { "Functionname=F" + j, "Enabled=" + f[0], "Functiontype=" + f[1], "Slaveaddress=1", "Startregister=" + f[2], "Registercount=" + f[3], "UCCNCstartregister=" + f[4] }.Select(k => "C0.F" + j + "." + k));
            }
            foreach (string k in keys) run.Host.Exec.Writekey("Modbus", k.Split('=')[0], k.Split('=')[1]);
        }

        /// <summary>
        /// The host's register array, filled by the read functions and sent by the write functions.
        /// </summary>
        static ushort Reg(HostRun run, int n) { return run.Host.Exec.modbus[n]; }

        [Fact]
        public void TheFormConfiguresConnectionsThatSurviveARestart()
        {
            using (var run = new HostRun("modbus-form"))
            {
                run.Host.Start(Dll);
                run.Host.Command("show " + Dll);
                Form f = run.WaitForm("Modbus");
                TreeView tree = (TreeView)run.Find(f, "tree");
                run.OnUI(() =>
                {
                    ((Button)run.Find(f, "btnAddConnection")).PerformClick();
                    ((Button)run.Find(f, "btnAddConnection")).PerformClick();
                    return 0;
                });
                run.OnUI(() => { tree.SelectedNode = tree.Nodes[0]; run.Find(f, "Description").Text = "Pump"; ((Button)run.Find(f, "btnApply")).PerformClick(); return 0; });
                run.OnUI(() =>
                {
                    tree.SelectedNode = tree.Nodes[1];
                    run.Find(f, "Description").Text = "X";
                    ((CheckBox)run.Find(f, "Enabled")).Checked = false;
                    // After Apply the invalid retry count is shown as 3, as the check below
                    // expects.
                    run.Find(f, "Retrycount").Text = "not a number";
                    ((Button)run.Find(f, "btnApply")).PerformClick();
                    return 0;
                });
                Assert.Equal("3", run.OnUI(() => run.Find(f, "Retrycount").Text));
                // With connection 00 selected, the new function is added under it as "00
                // Function".
                run.OnUI(() => { tree.SelectedNode = tree.Nodes[0]; ((Button)run.Find(f, "btnAddFunction")).PerformClick(); return 0; });
                Assert.Equal(new[] { "00 Pump", "01 X (Disabled)" }, run.OnUI(() => tree.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray()));
                Assert.Equal("00 Function", run.OnUI(() => tree.Nodes[0].Nodes[0].Text));
                // Removing the first connection renumbers the one left, so "01 X (Disabled)"
                // becomes "00 X (Disabled)".
                run.OnUI(() => { tree.SelectedNode = tree.Nodes[0]; ((Button)run.Find(f, "btnRemove")).PerformClick(); return 0; });
                Assert.Equal(new[] { "00 X (Disabled)" }, run.OnUI(() => tree.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray()));
            }
            // false keeps the profile, so this second host must rebuild the tree from what the
            // first one saved.
            using (var run = new HostRun("modbus-form", false))
            {
                run.Host.Start(Dll);
                run.Host.Command("show " + Dll);
                Form f = run.WaitForm("Modbus");
                Assert.Equal("00 X (Disabled)", run.OnUI(() => ((TreeView)run.Find(f, "tree")).Nodes[0].Text));
            }
        }

        [Fact]
        public void ReadsAndWritesGoBetweenTheSlaveAndTheHostRegisters()
        {
            using (var slave = new Slave())
            using (var run = new HostRun("modbus-tcp"))
            {
                slave.Registers[0] = 11; slave.Registers[1] = 22; slave.Registers[2] = 33;
                slave.Coils[1] = true;
                run.Host.Exec.SetModbusregisters(300, new ushort[] { 77 });
                run.Host.Exec.SetModbusregisters(310, new ushort[] { 5, 6 });
                run.Host.Exec.SetModbusregisters(320, new ushort[] { 1, 0, 1 });
                // The disabled function must never write, so slave register 40 stays 0; the last
                // function sends host register 300, holding 77, and the wait below expects coil 50
                // on.
                Configure(run, slave.Port, "True,Read_HoldingRegisters,0,3,100", "True,Read_Coils,0,2,200", "True,Write_SingleRegister,10,1,300",
                    "True,Write_MultipleRegisters,20,2,310", "True,Write_MultipleCoils,30,3,320", "False,Write_SingleRegister,40,1,300", "True,Write_SingleCoil,50,1,300");
                run.Host.Start(Dll);
                // Waits for the last read register and the coil of the last write; the checks
                // below assume the other functions have run by then.
                HostRun.WaitFor(() => Reg(run, 102) == 33 && slave.Coils[50]);
                Assert.Equal(new ushort[] { 11, 22, 33 }, run.Host.Exec.modbus.Skip(100).Take(3).ToArray());
                // Slave coils 0 and 1 arrive in host registers 200 and 201 as 0 and 1.
                Assert.Equal(new ushort[] { 0, 1 }, run.Host.Exec.modbus.Skip(200).Take(2).ToArray());
                Assert.Equal(77, slave.Registers[10]);
                Assert.Equal(new ushort[] { 5, 6 }, slave.Registers.Skip(20).Take(2).ToArray());
                Assert.Equal(new[] { true, false, true }, slave.Coils.Skip(30).Take(3).ToArray());
                Assert.Equal(0, slave.Registers[40]);
            }
        }

        [Fact]
        public void ErrorsAreRecordedShownAndRequestsRetriedAndAnAppliedEditReachesTheRunningConnection()
        {
            using (var slave = new Slave())
            using (var second = new Slave())
            using (var run = new HostRun("modbus-errors"))
            {
                slave.Registers[0] = 1;
                second.Registers[0] = 2;
                // The second function reads 10 registers from 95, past the slave's 100, so each
                // poll of it gets exception 2 while the first keeps reading.
                Configure(run, slave.Port, "True,Read_HoldingRegisters,0,1,100", "True,Read_HoldingRegisters,95,10,110");
                // With 2 retries a request that gets no answer is sent at least three times, as
                // checked at the end.
                run.Host.Exec.Writekey("Modbus", "C0.Retrycount", "2");
                run.Host.Start(Dll);
                run.Host.Command("show " + Dll);
                Form f = run.WaitForm("Modbus");
                TreeView t = (TreeView)run.Find(f, "tree");
                Func<string> errors = () => run.OnUI(() => run.Find(f, "errors").Text);
                // Selecting the connection node puts its fields and error text on the form.
                run.OnUI(() => { t.SelectedNode = t.Nodes[0]; return 0; });
                HostRun.WaitFor(() => Reg(run, 100) == 1 && errors().Contains("Slave exception 2"));

                Button apply = (Button)run.Find(f, "btnApply");
                // The hit test at the button's centre must return Apply itself, so no other
                // control covers it.
                Assert.Same(apply, run.OnUI(() => f.GetChildAtPoint(new Point(apply.Left + apply.Width / 2, apply.Top + apply.Height / 2))));
                // Applying a new port must switch the already running connection to the second
                // slave, whose register 0 holds 2.
                run.OnUI(() => { run.Find(f, "Portnumber").Text = second.Port.ToString(); apply.PerformClick(); return 0; });
                HostRun.WaitFor(() => Reg(run, 100) == 2);
                // Selecting a child expands its parent; within Begin/EndUpdate Mono's tree does not scroll the window, which can hang its X11 driver.
                run.OnUI(() => { t.BeginUpdate(); t.SelectedNode = t.Nodes[0].Nodes[1]; t.EndUpdate(); ((Button)run.Find(f, "btnRemove")).PerformClick(); t.SelectedNode = t.Nodes[0]; return 0; });
                // With the failing function removed, the error text must report OK and no slave
                // exception.
                HostRun.WaitFor(() => errors().Contains("Connection OK") && !errors().Contains("Slave exception"));

                // From here the second slave counts requests but answers none, so the plug-in
                // times out and retries.
                second.Silent = true;
                int before = second.Requests;
                HostRun.WaitFor(() => errors().Contains("Connection error"));
                // At least three requests since going silent: the first try plus the two retries
                // set above.
                Assert.True(second.Requests - before >= 3);
            }
        }
    }
}
