using System;

class Test {
    public static void Main() {
        Console.Write("Scrivi un numero intero: ");
        string s = Console.ReadLine();
        try {
            // int.Parse accepts surrounding whitespace and a leading sign; letters or decimals
            // land in the catch.
            int i = int.Parse(s);
            Console.WriteLine("Il numero è valido, ed è: " + i);
        } catch (FormatException) {
            Console.WriteLine("Hai immesso un valore non valido!");
        }
    }
}
