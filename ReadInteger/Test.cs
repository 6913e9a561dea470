using System;

class Test {
    public static void Main() {
        Console.Write("Scrivi un numero intero: ");
        string s = Console.ReadLine();
        try {
            // int.Parse accepts surrounding whitespace and a leading sign; letters, decimals or
            // numbers beyond the 32-bit range land in the catch.
            int i = int.Parse(s);
            Console.WriteLine("Il numero è valido, ed è: " + i);
        } catch (Exception e) when (e is FormatException || e is OverflowException) {
            Console.WriteLine("Hai immesso un valore non valido!");
        }
    }
}
