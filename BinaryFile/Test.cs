using System;
using System.IO;

class Test {
	/// <summary>
	/// The file holds no type markers, so the reads must use the same order and types as the
	/// writes. This example writes 5 + 8 + 1 + 4 = 18 bytes.
	/// </summary>
	public static void Main() {
		// Creazione delle variabili che saranno inserite nel file
		string s = "ciao";
		double d = 3.14;
		bool b = true;
		uint ui = 256;

		// Istanzio l'oggetto BinaryWriter associandolo al file "test.dat"
		BinaryWriter BW  = new BinaryWriter(new FileStream("test.dat", FileMode.Create, FileAccess.Write));

		// Scrittura della variabile stringa sul file, il metodo scrittura
		// automaticamente riconosce il tipo di dato da scrivere
		Console.WriteLine("Scrittura del dato: " + s);
		// Write(string) puts the byte length before the UTF-8 text, so "ciao" takes 5 bytes: 1 for
		// the length and 4 for the text. ReadString uses that length.
		BW.Write(s);

		// Scrittura del dato double
		Console.WriteLine("Scrittura del dato: " + d);
		BW.Write(d);

		// Scrittura del dato bool (valore booleano)
		Console.WriteLine("Scrittura del dato: " + b);
		BW.Write(b);

		// Scrittura del dato uint (intero positivo)
		Console.WriteLine("Scrittura del dato: " + ui);
		// A uint always takes 4 bytes, and ReadUInt32 must read exactly those 4.
		BW.Write(ui);

		// Chiusura file
		BW.Close();

		//Istanzio una variabile di tipo BinaryReader per operazioni di lettura sul file precedentemente creato
		BinaryReader BR = new BinaryReader(new FileStream("test.dat", FileMode.Open, FileAccess.Read));

		// Lettura del dato stringa dal file, il metodo ReadString legge una stringa senza
		// dover specificarne la lunghezza
		s = BR.ReadString();		
		Console.WriteLine("Ho letto il dato: " + s);

		// Lettura del dato double
		d = BR.ReadDouble();		
		Console.WriteLine("Ho letto il dato: " + d);

		// Lettura del dato booleano
		b = BR.ReadBoolean();		
		Console.WriteLine("Ho letto il dato: " + b);

		// Lettura del dato intero positivo
		ui = BR.ReadUInt32();		
		Console.WriteLine("Ho letto il dato: " + ui);

		// Chiusura del file
		BR.Close();
	}
}
