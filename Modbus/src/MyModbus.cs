/*
 * Keeps an editable set of Modbus connections, each holding its own list of read or write
 * functions, and draws them as a two-level WinForms TreeView. Connections and functions are
 * addressed purely by list index, and tree node positions copy those indices, so the tree has to
 * be regenerated after any add or remove to stay aligned. The error classes carry a code and text
 * per connection and per function. Each connection fills in default TCP and serial settings and
 * builds its Modloop when constructed.
 */
using System;
using Modbus.IO;
using Modbus.Device;
using System.Threading;
using System.Windows.Forms;
using System.ComponentModel;
using Modbus.Utility;
using System.Net.Sockets;
using Microsoft.Win32;
using System.Collections.Generic;
using Plugininterface;

namespace Modbus
{
    public class MyModbus 
    {
        ModbusForm mainform;

        /// <summary>
        /// The list index is the connection number that every index-based method below and the tree
        /// node position depend on.
        /// </summary>
        public List<ModbusConnection> conns;

        public MyModbus(ModbusForm mainform)
        {
            this.mainform = mainform;
            conns = new List<ModbusConnection>();
        }

        public void AddConnection(ModbusConnection newconnection)
            {
            conns.Add(newconnection);
            }

        /// <summary>
        /// RemoveAt shifts every later connection down by one index, and their Connectionnumber
        /// fields are not updated here; an out-of-range index throws ArgumentOutOfRangeException.
        /// </summary>
        public void RemoveConnection(int connectionnumber)
            {
                conns.RemoveAt(connectionnumber);
            }

        public void AddFunction(int Connectionnumber, ModbusConnection.ModbusFunction newfunction)
            {
                conns[Connectionnumber].Functions.Add(newfunction);
            }

        /// <summary>
        /// As with connections, later functions move down one index, so the tree must be rebuilt
        /// afterwards.
        /// </summary>
        public void RemoveFunction(int Connectionnumber, int Functionnumber)
            {
                conns[Connectionnumber].Functions.RemoveAt(Functionnumber);
            }

        /// <summary>
        /// Rebuilds from scratch; because Nodes.Add appends, tree.Nodes[i] is the node just added
        /// for conns[i], and its child j maps to Functions[j].
        /// </summary>
        public void GenerateTree(TreeView tree)
        {
            tree.Nodes.Clear();
            for (int i = 0; i<conns.Count; i++)
                {
                    tree.Nodes.Add(connName(i));
                    for (int j = 0; j < conns[i].Functions.Count; j++)
                    {
                        tree.Nodes[i].Nodes.Add(funcName(i, j));
                    }
                }

        }


        public string connName(int ptr)
        {
            // D2 pads to two digits, so connection 3 described as "Pump" and disabled gives "03
            // Pump (Disabled)"; indices of 100 or more show three digits.
            return ptr.ToString("D2") + " " + conns[ptr].Description + (conns[ptr].Enabled? "" : " (Disabled)");
        }

        public string funcName(int connptr, int funcptr)
        {
            // Same format as connName but numbered within its connection, e.g. function 0 named
            // "Read" and enabled gives "00 Read".
            return funcptr.ToString("D2") + " " + conns[connptr].Functions[funcptr].Functionname + (conns[connptr].Functions[funcptr].Enabled? "" : " (Disabled)");
        }



        public class Modbuserror
        {
            public int Connectionerrorcode;
            public string Connectionerrorstring;
            /// <summary>
            /// One entry per function error, alongside the connection-level code and text.
            /// </summary>
            public List<ModbusFunctionError> Functionerrors;
            public Modbuserror()
            {
                Connectionerrorcode = 0;
                Connectionerrorstring = "";
                Functionerrors = new List<ModbusFunctionError>();
            }
        }


        public class ModbusFunctionError
        {
            public int Functionerrorcode;
            public string Functionerrorstring;
            public string Line1;
            public string Line2;
            public ModbusFunctionError()
            {
                Functionerrorcode = 0;
                Functionerrorstring = "";
                Line1 = "";
                Line2 = "";
            }
        }


          /// <summary>
          /// MemberwiseClone makes a shallow copy, so a clone shares the Functions list,
          /// TCPdetails, Serialdetails, intface and Modloopinst with its source; clone those
          /// separately for independent settings.
          /// </summary>
          public class ModbusConnection: ICloneable
          {
             public enum ConnectionType{TCP, ASCII, RTU};
             public enum FunctionType{Read_Coils, Read_HoldingRegisters, Read_InputRegisters, Read_Inputs, Write_SingleCoil, Write_SingleRegister, Write_MultipleCoils, Write_MultipleRegisters};
             public Modbusinterface intface;
             public int Connectionnumber;
             public bool Enabled;
             public String Description;
             /// <summary>
             /// Initialised at declaration so every connection starts with an empty function list
             /// rather than null.
             /// </summary>
             public List<ModbusFunction> Functions = new List<ModbusFunction>();

             public int Retrycount;
             public int Timeout;
             public int Loopinterval;

             public ConnectionType Type;

             public TCPproperties TCPdetails = new TCPproperties();
             public Serialproperties Serialdetails = new Serialproperties();

             public Modloop Modloopinst;

             /// <summary>
             /// All fields are value types or strings, so MemberwiseClone yields a fully
             /// independent copy.
             /// </summary>
             public class ModbusFunction : ICloneable
             { 
               public string Functionname;
               public bool Enabled;
               public FunctionType Functiontype;
               /// <summary>
               /// Stored as a byte, which limits the slave address to 0–255.
               /// </summary>
               public byte Slaveaddress;
               public int Startregister;
               public int Registercount;
               public int UCCNCstartregister;
                 

               public ModbusFunction(string Functionname)
               {
                   this.Functionname = Functionname;
                   this.Enabled = true;
                   this.Functiontype = FunctionType.Read_Coils;
                   this.Slaveaddress = 0;
                   this.Startregister = 0;
                   // A new function reads one coil from register 0 of slave 0 until edited.
                   this.Registercount = 1;
                   this.UCCNCstartregister = 0;
               }

               public Object Clone()
               {
                   return this.MemberwiseClone();
               }

             }


            public class TCPproperties: ICloneable
            {
                public string IPaddress;
                public int Portnumber;

                public Object Clone()
                {
                    return this.MemberwiseClone();
                }
            }

            public class Serialproperties: ICloneable
            {
                public int Baudrate;
                public int Databits;
                public int Stopbits;
                public Parityenum Parity;
                public string Comport; 
                public bool RS485mode;

                public Object Clone()
                {
                    return this.MemberwiseClone();
                }
            }


            /// <summary>
            /// Modloopinst is created last, after all defaults are set, so Modloop receives a fully
            /// initialised connection through this.
            /// </summary>
            public ModbusConnection(String Description, Modbusinterface intface, Entry UC)
            {
                Connectionnumber = 0;
                Enabled = true;
                this.intface = intface;
                this.Description = Description;
                Retrycount = 3;
                Timeout = 25;
                Loopinterval = 100;
                TCPdetails.Portnumber = 502;
                TCPdetails.IPaddress = "127.000.000.001";
                Serialdetails.Baudrate = 9600;
                Serialdetails.Comport = "";
                Serialdetails.Databits = 8;
                Serialdetails.Parity = Parityenum.None;
                Serialdetails.Stopbits = 1;
                Serialdetails.RS485mode = false;

                Modloopinst = new Modloop(this, UC);
            }

            /// <summary>
            /// Connectionnumber stays 0 from the constructor until set here or assigned directly.
            /// </summary>
            public void Setconnectionnumber(int Connectionnumber)
            {
                this.Connectionnumber = Connectionnumber;
            }

            public Object Clone()
            {
                return this.MemberwiseClone();
            }
          }

        }
}
