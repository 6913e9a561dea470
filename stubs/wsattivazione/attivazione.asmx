<%@ WebService Language="C#" Class="Attivazione" %>
// Stand-in for the outside activation web service that GestioneAttivazioni calls
// (wsattivazione/Reference.cs). It keeps its records in App_Data/attivazioni.txt, a copy of
// attivazioni.txt made by services.sh; one record a line:
// ID_Attivazione;CodiceProdotto;Cliente;DataAttivazione;CodiceAttivazione
using System;
using System.Globalization;
using System.IO;
using System.Web.Services;

public class sCliente
{
    public int ID_Attivazione;
    public string Cliente;
    public DateTime DataAttivazione;
    public string CodiceAttivazione;
}

[WebService(Namespace = "http://Articoli.ralneRen.com/Attivazione/")]
public class Attivazione : WebService
{
    string DataFile { get { return Server.MapPath("App_Data/attivazioni.txt"); } }

    [WebMethod]
    public sCliente CercaProdotto(string CodiceProdotto)
    {
        foreach (string line in File.ReadAllLines(DataFile))
        {
            string[] field = line.Split(';');
            if (field[1] == CodiceProdotto)
            {
                sCliente cliente = new sCliente();
                cliente.ID_Attivazione = int.Parse(field[0]);
                cliente.Cliente = field[2];
                if (field[3] != "") cliente.DataAttivazione = DateTime.Parse(field[3], CultureInfo.InvariantCulture);
                cliente.CodiceAttivazione = field[4];
                return cliente;
            }
        }
        return new sCliente();
    }

    [WebMethod]
    public int SbloccaAttivazione(int ID_Attivazione)
    {
        string[] lines = File.ReadAllLines(DataFile);
        for (int i = 0; i < lines.Length; i++)
        {
            string[] field = lines[i].Split(';');
            if (field[0] == ID_Attivazione.ToString())
            {
                lines[i] = string.Join(";", field[0], field[1], field[2], "", "");
                File.WriteAllLines(DataFile, lines);
                return 1;
            }
        }
        return 0;
    }
}
