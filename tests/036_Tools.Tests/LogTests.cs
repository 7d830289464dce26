/*
 * Checks the size rollover of LogManager's file. A log larger than 1,048,576 bytes is moved to
 * kofaxvrs.oldlog before the next entry is written, while a log of exactly that size keeps growing
 * in place.
 */
using System.IO;
using Galtarix.VRS.Administration.Console.Tools;
using Xunit;

namespace Tools.Tests
{
    public class LogTests
    {
        readonly LogManager m_log;
        readonly string m_oldLog;

        public LogTests()
        {
            TestEnvironment.Init();
            m_log = LogManager.GetInstance();
            m_oldLog = Path.Combine(m_log.LogFilePath, "kofaxvrs.oldlog");
            // A leftover old log from another run would upset the existence check.
            File.Delete(m_oldLog);
        }

        void FillLog(int bytes)
        {
            // Replaces the log's content with the given number of ASCII 'a' characters, one byte
            // each.
            File.WriteAllText(m_log.LogFullFileName, new string('a', bytes));
        }

        [Fact]
        public void LogLargerThanOneMegabyteRollsOverToTheOldLog()
        {
            FillLog(1024 * 1024 + 1);

            m_log.Log(this, "scanner added", LogLevel.Warning);

            // The old log keeps all 1,048,577 bytes, and the new file starts with the entry.
            Assert.Equal(1024 * 1024 + 1, new FileInfo(m_oldLog).Length);
            string text = File.ReadAllText(m_log.LogFullFileName);
            Assert.Contains("Warning: [Source: Tools.Tests.LogTests", text);
            Assert.EndsWith("scanner added" + System.Environment.NewLine, text);
        }

        [Fact]
        public void LogOfExactlyOneMegabyteIsNotRolledOver()
        {
            FillLog(1024 * 1024);

            m_log.Log("one more line");

            Assert.False(File.Exists(m_oldLog));
            Assert.True(new FileInfo(m_log.LogFullFileName).Length > 1024 * 1024);
        }
    }
}
