/*
 * Builds a Modbus master from a connection's settings and carries out one configured function per
 * call, moving values between a slave device and the host's Modbus register array. Open chooses a
 * TCP or serial transport, applies the timeout and wraps it in a Master with the connection's
 * retry count. Run dispatches on the function type. Reads copy slave data into host registers
 * starting at UCCNCstartregister, and writes take host registers from there and send them. The
 * caller opens once, calls Run repeatedly with the same Master, and owns its disposal.
 */
using System;
using System.IO.Ports;
using System.Linq;
using System.Net;
using Modbus.Device;
using Modbus.IO;
using Plugininterface;

namespace Modbus
{
    /// <summary>
    /// Members are in the same order as System.IO.Ports.Parity (None 0 through Space 4), so a value
    /// of this enum cast to Parity keeps its meaning.
    /// </summary>
    public enum Parityenum { None, Odd, Even, Mark, Space }

    /// <summary>
    /// A connection's link to the Modbus client: opens the TCP or serial transport from the
    /// connection's details and runs one function between the slave and the host's Modbus
    /// registers.
    /// </summary>
    public class Modbusinterface
    {
        /// <summary>
        /// Throws on a malformed address or a port that cannot be created; the caller must dispose
        /// the returned Master.
        /// </summary>
        public Master Open(MyModbus.ModbusConnection c)
        {
            Transport t;
            if (c.Type == MyModbus.ModbusConnection.ConnectionType.TCP)
            {
                // The address is kept zero-padded ("127.000.000.001"), so each octet is read as decimal.
                byte[] octets = c.TCPdetails.IPaddress.Split('.').Select(o => byte.Parse(o.Trim())).ToArray();
                t = new TcpTransport(new IPAddress(octets).ToString(), c.TCPdetails.Portnumber, c.Timeout);
            }
            else
            {
                MyModbus.ModbusConnection.Serialproperties s = c.Serialdetails;
                // Any Stopbits value other than 2 maps to one stop bit.
                SerialPort port = new SerialPort(s.Comport, s.Baudrate, (Parity)s.Parity, s.Databits, s.Stopbits == 2 ? StopBits.Two : StopBits.One);
                port.RtsEnable = s.RS485mode;
                // ASCII framing is used only for the ASCII connection type; every other non-TCP
                // type gets the transport's other framing.
                t = new SerialTransport(port, c.Type == MyModbus.ModbusConnection.ConnectionType.ASCII);
            }
            // Set here as well, so both transports end with the connection's timeout.
            t.Timeout = c.Timeout;
            return new Master(t, c.Retrycount);
        }

        public void Run(Master m, MyModbus.ModbusConnection.ModbusFunction f, Entry UC)
        {
            ushort[] values;
            // A function type with no case below falls through and does nothing.
            switch (f.Functiontype)
            {
                case MyModbus.ModbusConnection.FunctionType.Read_Coils:
                case MyModbus.ModbusConnection.FunctionType.Read_Inputs:
                    // Coils and discrete inputs share ReadBits; each bit becomes a register of 1
                    // or 0, e.g. [true,false,true] is stored as [1,0,1].
                    byte fc = f.Functiontype == MyModbus.ModbusConnection.FunctionType.Read_Coils ? Master.ReadCoils : Master.ReadInputs;
                    UC.SetModbusregisters(f.UCCNCstartregister, m.ReadBits(fc, f.Slaveaddress, f.Startregister, f.Registercount).Select(b => (ushort)(b ? 1 : 0)).ToArray());
                    break;
                case MyModbus.ModbusConnection.FunctionType.Read_HoldingRegisters:
                    UC.SetModbusregisters(f.UCCNCstartregister, m.ReadRegisters(Master.ReadHoldingRegisters, f.Slaveaddress, f.Startregister, f.Registercount));
                    break;
                case MyModbus.ModbusConnection.FunctionType.Read_InputRegisters:
                    UC.SetModbusregisters(f.UCCNCstartregister, m.ReadRegisters(Master.ReadInputRegisters, f.Slaveaddress, f.Startregister, f.Registercount));
                    break;
                case MyModbus.ModbusConnection.FunctionType.Write_SingleCoil:
                    // Single writes read exactly one host register; any nonzero value switches the
                    // coil on.
                    UC.GetModbusregisters(f.UCCNCstartregister, 1, out values);
                    m.WriteCoil(f.Slaveaddress, f.Startregister, values[0] != 0);
                    break;
                case MyModbus.ModbusConnection.FunctionType.Write_SingleRegister:
                    UC.GetModbusregisters(f.UCCNCstartregister, 1, out values);
                    m.WriteRegister(f.Slaveaddress, f.Startregister, values[0]);
                    break;
                case MyModbus.ModbusConnection.FunctionType.Write_MultipleCoils:
                    // Multiple writes take Registercount host registers, so the slave receives
                    // that many values starting at Startregister.
                    UC.GetModbusregisters(f.UCCNCstartregister, f.Registercount, out values);
                    m.WriteCoils(f.Slaveaddress, f.Startregister, values.Select(v => v != 0).ToArray());
                    break;
                case MyModbus.ModbusConnection.FunctionType.Write_MultipleRegisters:
                    UC.GetModbusregisters(f.UCCNCstartregister, f.Registercount, out values);
                    m.WriteRegisters(f.Slaveaddress, f.Startregister, values);
                    break;
            }
        }
    }
}
