/*
 * Tests two console programs end to end by starting each one as a child process in a fresh
 * temporary folder made by NewFolder. Run writes one line of input, closes input, reads all output
 * and waits for the exit. Each test then checks the printed text, and for the binary-file programs
 * it also reads test.dat back from that folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

public class ConsoleProgramTests
{
    // Runs a console program as a user does, from a working folder of the test's own.
    static string Run(string program, string input, string folder)
    {
        var start = new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, program))
        {
            UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, WorkingDirectory = folder
        };
        using (var process = Process.Start(start))
        {
            process.StandardInput.WriteLine(input);
            // Closing input ends the stream, so a program that keeps reading does not block.
            // Reading output to the end before WaitForExit keeps a full output pipe from stalling
            // the child.
            process.StandardInput.Close();
            string output = process.StandardOutput.ReadToEnd();
            process.WaitForExit();
            return output;
        }
    }

    static string NewFolder()
    {
        string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
        Directory.CreateDirectory(folder);
        return folder;
    }

    [Theory]
    [InlineData("  42 ", "Il numero è valido, ed è: 42")]
    [InlineData("ciao", "Hai immesso un valore non valido!")]
    [InlineData("99999999999", "Hai immesso un valore non valido!")]
    public void ReadIntegerAcceptsWholeNumbersAndRefusesText(string input, string expected)
    {
        // Prompt and result share one line, so the expected text is the prompt plus the message,
        // and Trim drops the trailing newline. "99999999999" is too large for a 32-bit integer and
        // must be refused just like text.
        Assert.Equal("Scrivi un numero intero: " + expected, Run("ReadInteger.exe", input, NewFolder()).Trim());
    }

    [Theory]
    [InlineData("BinaryFile.exe")]
    [InlineData("BinaryFileShort.exe")]
    public void WritesTestDatAndReadsItBack(string program)
    {
        string folder = NewFolder();
        string output = Run(program, "", folder);
        Assert.Contains("Ho letto il dato: ciao", output);
        using (var reader = new BinaryReader(File.OpenRead(Path.Combine(folder, "test.dat"))))
        {
            Assert.Equal("ciao", reader.ReadString());
            // Values are read in the order they were written (string, double, bool, unsigned
            // 32-bit integer), since reading out of order would misread the bytes.
            Assert.Equal(3.14, reader.ReadDouble());
            Assert.True(reader.ReadBoolean());
            Assert.Equal(256u, reader.ReadUInt32());
        }
    }
}
