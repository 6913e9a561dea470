/*
 * Writes a string, double, bool and uint to test.dat, then reads them back in the same order and
 * prints each one.
 */
using System;
using System.IO;

class Test {
  public static void Main() {
    string s = "ciao";
    double d = 3.14;
    bool b = true;
    uint u = 256;
    BinaryWriter w = new BinaryWriter(new FileStream("test.dat", FileMode.Create, FileAccess.Write));
    Console.WriteLine("Scrittura del dato: " + s);
    // The string gets a length prefix, which is how ReadString later finds where it ends.
    w.Write(s);
    Console.WriteLine("Scrittura del dato: " + d);
    w.Write(d);
    Console.WriteLine("Scrittura del dato: " + b);
    w.Write(b);
    Console.WriteLine("Scrittura del dato: " + u);
    w.Write(u);
    // Closing flushes buffered bytes, so the file is complete before it is reopened.
    w.Close();
    BinaryReader r = new BinaryReader(new FileStream("test.dat", FileMode.Open, FileAccess.Read));
    // The file holds no type tags, so the reads must follow the write order exactly.
    string sRead = r.ReadString();
    Console.WriteLine("Ho letto il dato: " + sRead);
    double dRead = r.ReadDouble();
    Console.WriteLine("Ho letto il dato: " + dRead);
    bool bRead = r.ReadBoolean();
    Console.WriteLine("Ho letto il dato: " + bRead);
    uint uRead = r.ReadUInt32();
    Console.WriteLine("Ho letto il dato: " + uRead);
    r.Close();
  }
}
