using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;

namespace Autodesk.AutoCAD.ExportLayoutUI
{

    internal enum MsgSeverity
    {
        OperationAborted = 0,
        OperationHalted,
        ObjectsSkipped,
        UnexpectedDataFound
    }

	/// <summary>
	/// Keeps one instance per process. Messages build up in two lists: user text, and log text that
	/// also holds the detail strings.
	/// </summary>
	[SuppressMessage("Style", "IDE0055:Fix formatting", Justification = "Preserving original formatting style")]
	internal class UserMessageHelper
    {

        private StreamWriter _logFile;

        private List<string> _normalMsgList;
        private List<string> _logFileList;

        /// <summary>
        /// Never reset outside the constructor, so messages from earlier calls stay in the lists
        /// for the life of the process.
        /// </summary>
        static UserMessageHelper _helperInstance ;

        protected UserMessageHelper()
        {
            _helperInstance = null;
            _logFile = null;
            _normalMsgList = new List<string>();
            _logFileList = new List<string>();
        }

        /// <summary>
        /// The finalizer closes the log only if it is still open; LogAllMessages and
        /// GetLogFileContent both close it and set it to null.
        /// </summary>
        ~UserMessageHelper()
        {
            if (_logFile != null)
            {
                _logFile.Close();
            }
        }

        public static UserMessageHelper Instance()
        {
            if (_helperInstance == null)
            {
                _helperInstance = new UserMessageHelper();
            }
            return _helperInstance;

        }

        public DialogResult UserMessage(string strText, string strCaption, MessageBoxButtons buttons, MsgSeverity msgSeverity)
        {
            MessageBoxIcon msgIcon = MessageBoxIcon.Information;
            DialogResult dlgResult = DialogResult.None;

            switch (msgSeverity)
            {
                case MsgSeverity.OperationAborted:
                    msgIcon = MessageBoxIcon.Error;
                    break;
                case MsgSeverity.OperationHalted:
                    msgIcon = MessageBoxIcon.Error;
                    break;
                case MsgSeverity.ObjectsSkipped:
                    msgIcon = MessageBoxIcon.Warning;
                    break;
                case MsgSeverity.UnexpectedDataFound:
                    msgIcon = MessageBoxIcon.Warning;
                    break;
            }

            // add message to internal lists
            _normalMsgList.Add(strText);
            _logFileList.Add(strText);


            if ((msgSeverity == MsgSeverity.OperationAborted) || (msgSeverity == MsgSeverity.OperationHalted))
            {
                // show message in message box
                dlgResult = MessageBox.Show(strText, strCaption, buttons, msgIcon);
            }
            return dlgResult;
        }

		// [Method(Name = "UserMessage") Overloaded Function - Get All Message Variables as Parameters]
		// Description :
		//		This function is overloaded to provide additional support
		//		for messages contained in arguments.
		//**********************************************************************//
		public DialogResult UserMessage(string strDetailText,						// Text to go into the Detail section of the Error Report
										string strText,								// Text that is the "short" message
										string strCaption,							// Text that goes into the "Caption"
										MessageBoxButtons buttons,					// We are constrained to what the Win32 MessageBox function provides
										MsgSeverity msgSeverity)						// Specific levels we agreed to minus 2 .NET native levels          
		{
			// Only save a detail message if the item as been defined already.
			if (strDetailText.Length > 0)
			{
				// The detail goes into the log list before the short text, so it comes first in
				// the log.
				_logFileList.Add(strDetailText);
			}

			// Call method to do real work
			return UserMessage(strText, strCaption, buttons, msgSeverity);

		} // end of method UserMessage( overloaded print function )


		public void UserMessage(int index)
		{
			// A negative index is not checked and would throw.
			if (index >= _normalMsgList.Count)
			{
				return;
			}

			MessageBox.Show(_normalMsgList[index]);
		}

		public void AllUserMessages()
		{
			// Starts as null, so with no messages an empty box is shown. Example: for three
			// messages, the first two are each followed by " \n " and the last is added below.
			string allMessages = null;

			for (int listIndex = 0; listIndex < _normalMsgList.Count - 1; listIndex++)
			{
				allMessages += _normalMsgList[listIndex];
				allMessages += (" \n ");
			}

			// if there is at least one message add it
			if (_normalMsgList.Count >= 1)
			{
				allMessages += _normalMsgList[_normalMsgList.Count - 1];
			}

			MessageBox.Show(allMessages);
		}

		public void LogMessage(int index)
		{
			if (index >= _logFileList.Count)
			{
				return;
			}

			// The file stays open after this call until LogAllMessages or GetLogFileContent closes
			// it.
			OpenLogFile();
			_logFile.WriteLine(_logFileList[index]);
		}

		public void LogAllMessages()
		{
			OpenLogFile();

			for (int listIndex = 0; listIndex < _logFileList.Count; listIndex++)
			{
				_logFile.WriteLine(_logFileList[listIndex]);
			}

			// delete messages - they are written to log file
			_logFileList.Clear();

			// close log file
			_logFile.Close();
			_logFile = null;
		}

		public string GetLogFileContent()
		{
			// make sure that last messages are written to file ( otherwise we don't have a handle to the file
			if (_logFile != null)
			{
				_logFile.Close();
				_logFile = null;
			}

			// Throws if the log was never written, because the file does not exist then.
			return File.ReadAllText(Environment.GetEnvironmentVariable("TEMP") + "\\ExportLayout.log");
		}

		private void OpenLogFile()
		{
			// function opens the file or appends to file if it already exists.
			if (_logFile != null)
			{
				// file is already open, nothing to do
				return;
			}

			// open file if it exists or create a new one
			string path = Environment.GetEnvironmentVariable("TEMP");
			path += ("\\ExportLayout.log");

			// Both branches end with a writer at the end of the file; AppendText keeps the old
			// contents between sessions.
			if (File.Exists(path))
			{
				_logFile = File.AppendText(path);
			}
			else
			{
				_logFile = File.CreateText(path);
			}
		}
	}
}
