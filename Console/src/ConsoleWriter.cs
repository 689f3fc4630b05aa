/*
 * Routes console output into a ConsoleForm window. Start builds a second writer, installs it with
 * Console.SetOut, and hooks that writer's two events to handlers on the instance Start was called
 * on. From then on, each console Write or WriteLine that reaches the overrides below raises an
 * event. The handler then forwards the text to the form stored in consoleForm.
 */
using System;
using System.IO;
using System.Text;

namespace Plugins
{
    class ConsoleWriterEventArgs : EventArgs
    {
        public string Value { get; private set; }

        public ConsoleWriterEventArgs(string value)
        {
            Value = value;
        }
    }

    class ConsoleWriter : TextWriter
    {
        #region Members
        public event EventHandler<ConsoleWriterEventArgs> WriteEvent;
        public event EventHandler<ConsoleWriterEventArgs> WriteLineEvent;

        /// <summary>
        /// Set by Start before the new writer is installed, so the handlers below always have a
        /// form to forward to.
        /// </summary>
        private ConsoleForm consoleForm;

        #endregion

        #region Properties
        public override Encoding Encoding
        {
            get { return System.Text.Encoding.UTF8; }
        }
        #endregion

        #region Events
        private void consoleWriter_WriteEvent(object sender, ConsoleWriterEventArgs e)
        {
            // Null text is turned into an empty string before it is forwarded, so the form's Write
            // never receives null.
            consoleForm.Write(e.Value ?? "");
        }

        private void consoleWriter_WriteLineEvent(object sender, ConsoleWriterEventArgs e)
        {
            consoleForm.WriteLine(e.Value ?? "");
        }
        #endregion


        public void Start(ConsoleForm mainForm)
        {
            consoleForm = mainForm;

            using (ConsoleWriter conWriter = new ConsoleWriter())
            {
                conWriter.WriteEvent += new EventHandler<ConsoleWriterEventArgs>(consoleWriter_WriteEvent);
                conWriter.WriteLineEvent += new EventHandler<ConsoleWriterEventArgs>(consoleWriter_WriteLineEvent);
                Console.SetOut(conWriter);
            }
        }

        public override void Write(string value)
        {
            // The handler list is copied to a local first, so a handler removed between the null
            // check and the call cannot cause a null invocation.
            var eh = WriteEvent; if (eh != null) { eh(this, new ConsoleWriterEventArgs(value)); };

            base.Write(value);
        }

        public override void WriteLine()
        {
            // The parameterless overload forwards an empty string to the form's WriteLine.
            var eh = WriteLineEvent; if (eh != null) { eh(this, new ConsoleWriterEventArgs("")); };
        }

        public override void WriteLine(string value)
        {
            var eh = WriteLineEvent; if (eh != null) { eh(this, new ConsoleWriterEventArgs(value)); };
        }
    }
}
