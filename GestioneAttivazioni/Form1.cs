/*
 * A Windows Forms window that looks up a product by code through the activation web service and
 * can release an existing activation. Main starts the form. The search button is also the form's
 * Accept button, so Enter triggers it; it calls CercaProdotto and fills the panel, which stays
 * hidden until the first search, with ID, customer, activation code and date. The unblock button
 * is enabled only by a search whose activation code is not the empty string. It sends the shown ID
 * to SbloccaAttivazione and, on a result of 1, re-runs the search so the panel shows the new
 * state. Both handlers create a fresh proxy per click and report SOAP, network and other failures
 * in message boxes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GestioneAttivazioni
{
	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblCodice;
		private System.Windows.Forms.TextBox tbxCodiceProdotto;
		private System.Windows.Forms.Button btnCerca;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label lblCliente;
		private System.Windows.Forms.Label lblCodiceAttivazione;
		private System.Windows.Forms.Button btnSblocca;
		private System.Windows.Forms.Label lblTitoloCliente;
		private System.Windows.Forms.Label lblTitoloCodiceAtt;
		private System.Windows.Forms.Label lblTitoloDataAttiv;
		private System.Windows.Forms.Label lblDataAttivazione;
		private System.Windows.Forms.Label lblIDAttivazione;
		private System.Windows.Forms.Label lblTitoloIDAttivazione;
		private System.Windows.Forms.Label lblMessage;
		
		/// <summary>
		/// Designer container for components that need disposal; no code here assigns it, so it
		/// stays null, and Dispose checks for that.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Disposes the designer container only on an explicit dispose (disposing true), then lets
		/// the base form release its controls and window handle.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblCodice = new System.Windows.Forms.Label();
			this.tbxCodiceProdotto = new System.Windows.Forms.TextBox();
			this.btnCerca = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.lblDataAttivazione = new System.Windows.Forms.Label();
			this.lblTitoloDataAttiv = new System.Windows.Forms.Label();
			this.lblTitoloCodiceAtt = new System.Windows.Forms.Label();
			this.lblTitoloCliente = new System.Windows.Forms.Label();
			this.lblTitoloIDAttivazione = new System.Windows.Forms.Label();
			this.lblIDAttivazione = new System.Windows.Forms.Label();
			this.btnSblocca = new System.Windows.Forms.Button();
			this.lblCodiceAttivazione = new System.Windows.Forms.Label();
			this.lblCliente = new System.Windows.Forms.Label();
			this.lblMessage = new System.Windows.Forms.Label();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblCodice
			// 
			this.lblCodice.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold)), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblCodice.Location = new System.Drawing.Point(16, 48);
			this.lblCodice.Name = "lblCodice";
			this.lblCodice.Size = new System.Drawing.Size(112, 16);
			this.lblCodice.TabIndex = 0;
			this.lblCodice.Text = "Codice Prodotto";
			// 
			// tbxCodiceProdotto
			// 
			this.tbxCodiceProdotto.Location = new System.Drawing.Point(144, 48);
			this.tbxCodiceProdotto.Name = "tbxCodiceProdotto";
			this.tbxCodiceProdotto.Size = new System.Drawing.Size(192, 20);
			this.tbxCodiceProdotto.TabIndex = 1;
			this.tbxCodiceProdotto.Text = "";
			// 
			// btnCerca
			// 
			this.btnCerca.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCerca.Location = new System.Drawing.Point(352, 48);
			this.btnCerca.Name = "btnCerca";
			this.btnCerca.Size = new System.Drawing.Size(88, 24);
			this.btnCerca.TabIndex = 2;
			this.btnCerca.Text = "Cerca";
			this.btnCerca.Click += new System.EventHandler(this.btnCerca_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.lblMessage);
			this.panel1.Controls.Add(this.lblDataAttivazione);
			this.panel1.Controls.Add(this.lblTitoloDataAttiv);
			this.panel1.Controls.Add(this.lblTitoloCodiceAtt);
			this.panel1.Controls.Add(this.lblTitoloCliente);
			this.panel1.Controls.Add(this.lblTitoloIDAttivazione);
			this.panel1.Controls.Add(this.lblIDAttivazione);
			this.panel1.Controls.Add(this.btnSblocca);
			this.panel1.Controls.Add(this.lblCodiceAttivazione);
			this.panel1.Controls.Add(this.lblCliente);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(0, 118);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(616, 216);
			this.panel1.TabIndex = 3;
			this.panel1.Visible = false;
			// 
			// lblDataAttivazione
			// 
			this.lblDataAttivazione.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblDataAttivazione.ForeColor = System.Drawing.Color.Blue;
			this.lblDataAttivazione.Location = new System.Drawing.Point(160, 120);
			this.lblDataAttivazione.Name = "lblDataAttivazione";
			this.lblDataAttivazione.Size = new System.Drawing.Size(200, 20);
			this.lblDataAttivazione.TabIndex = 8;
			// 
			// lblTitoloDataAttiv
			// 
			this.lblTitoloDataAttiv.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold)), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblTitoloDataAttiv.Location = new System.Drawing.Point(24, 120);
			this.lblTitoloDataAttiv.Name = "lblTitoloDataAttiv";
			this.lblTitoloDataAttiv.Size = new System.Drawing.Size(112, 20);
			this.lblTitoloDataAttiv.TabIndex = 7;
			this.lblTitoloDataAttiv.Text = "Data Attivazione";
			// 
			// lblTitoloCodiceAtt
			// 
			this.lblTitoloCodiceAtt.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold)), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblTitoloCodiceAtt.Location = new System.Drawing.Point(24, 88);
			this.lblTitoloCodiceAtt.Name = "lblTitoloCodiceAtt";
			this.lblTitoloCodiceAtt.Size = new System.Drawing.Size(128, 20);
			this.lblTitoloCodiceAtt.TabIndex = 6;
			this.lblTitoloCodiceAtt.Text = "Codice Attivazione";
			// 
			// lblTitoloCliente
			// 
			this.lblTitoloCliente.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold)), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblTitoloCliente.Location = new System.Drawing.Point(24, 56);
			this.lblTitoloCliente.Name = "lblTitoloCliente";
			this.lblTitoloCliente.Size = new System.Drawing.Size(56, 20);
			this.lblTitoloCliente.TabIndex = 5;
			this.lblTitoloCliente.Text = "Cliente";
			// 
			// lblTitoloIDAttivazione
			// 
			this.lblTitoloIDAttivazione.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold)), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblTitoloIDAttivazione.Location = new System.Drawing.Point(24, 24);
			this.lblTitoloIDAttivazione.Name = "lblTitoloIDAttivazione";
			this.lblTitoloIDAttivazione.Size = new System.Drawing.Size(104, 20);
			this.lblTitoloIDAttivazione.TabIndex = 4;
			this.lblTitoloIDAttivazione.Text = "ID Attivazione";
			// 
			// lblIDAttivazione
			// 
			this.lblIDAttivazione.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblIDAttivazione.ForeColor = System.Drawing.Color.Blue;
			this.lblIDAttivazione.Location = new System.Drawing.Point(160, 24);
			this.lblIDAttivazione.Name = "lblIDAttivazione";
			this.lblIDAttivazione.Size = new System.Drawing.Size(72, 20);
			this.lblIDAttivazione.TabIndex = 3;
			// 
			// btnSblocca
			// 
			this.btnSblocca.Enabled = false;
			this.btnSblocca.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnSblocca.Location = new System.Drawing.Point(512, 120);
			this.btnSblocca.Name = "btnSblocca";
			this.btnSblocca.Size = new System.Drawing.Size(96, 32);
			this.btnSblocca.TabIndex = 2;
			this.btnSblocca.Text = "Sblocca";
			this.btnSblocca.Click += new System.EventHandler(this.btnSblocca_Click);
			// 
			// lblCodiceAttivazione
			// 
			this.lblCodiceAttivazione.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblCodiceAttivazione.ForeColor = System.Drawing.Color.Blue;
			this.lblCodiceAttivazione.Location = new System.Drawing.Point(160, 88);
			this.lblCodiceAttivazione.Name = "lblCodiceAttivazione";
			this.lblCodiceAttivazione.Size = new System.Drawing.Size(328, 20);
			this.lblCodiceAttivazione.TabIndex = 1;
			// 
			// lblCliente
			// 
			this.lblCliente.Font = new System.Drawing.Font("Verdana", 8.25F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblCliente.ForeColor = System.Drawing.Color.Blue;
			this.lblCliente.Location = new System.Drawing.Point(160, 56);
			this.lblCliente.Name = "lblCliente";
			this.lblCliente.Size = new System.Drawing.Size(104, 20);
			this.lblCliente.TabIndex = 0;
			// 
			// lblMessage
			// 
			this.lblMessage.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.lblMessage.Font = new System.Drawing.Font("Verdana", 9F, ((System.Drawing.FontStyle)(System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic)), ((System.Drawing.GraphicsUnit)(System.Drawing.GraphicsUnit.Pixel)), ((System.Byte)(0)));
			this.lblMessage.ForeColor = System.Drawing.Color.Red;
			this.lblMessage.Location = new System.Drawing.Point(0, 184);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(616, 32);
			this.lblMessage.TabIndex = 9;

			// 
			// Form1
			// 
			this.AcceptButton = this.btnCerca;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(616, 334);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.btnCerca);
			this.Controls.Add(this.tbxCodiceProdotto);
			this.Controls.Add(this.lblCodice);
			this.Name = "Form1";
			this.Text = "Gestione Attivazioni";
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Visual styles are enabled before the form is constructed so its controls are created
			// with them; Application.Run then blocks on the message loop until the form closes.
			Application.EnableVisualStyles();
			Application.Run(new Form1());
		}

		private void btnCerca_Click(object sender, System.EventArgs e)
		{
			// Unblock is disabled first so that only a lookup returning an activation code turns
			// it back on. On a miss, on a product that isn't activated, or on any exception, it
			// stays off.
			this.btnSblocca.Enabled=false;
			this.lblMessage.Text="";
			// The labels are cleared before the panel is shown, so on error or no match no earlier
			// product's values are left on it.
			this.lblCliente.Text = this.lblIDAttivazione.Text = this.lblCodiceAttivazione.Text = this.lblDataAttivazione.Text = String.Empty;
			this.panel1.Visible = true;

			try
			{
				// A new proxy per click keeps no state between searches; the call below is
				// synchronous, so the window does not respond until the service answers or fails.
				wsattivazione.WSAttivazione oW = new wsattivazione.WSAttivazione();

				wsattivazione.sCliente oCliente = oW.CercaProdotto(this.tbxCodiceProdotto.Text);

				// A null customer name is read as "product not found"; on this path the labels
				// stay empty.
				if (oCliente.Cliente == null)
				{
					MessageBox.Show("Nessun prodotto trovato con il codice " + this.tbxCodiceProdotto.Text + "\n" + "Assicurati di aver digitato correttamente il codice", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
				else
				{
					// Example: a record whose CodiceAttivazione is "" takes the else path, showing
					// ID and customer with the red "Prodotto non attivato" note and unblock left
					// disabled.
					if (oCliente.CodiceAttivazione != String.Empty)
					{
						this.lblCodiceAttivazione.Text = oCliente.CodiceAttivazione;
						// DateTime.ToString() with no format uses the current culture's general
						// date and long time pattern.
						this.lblDataAttivazione.Text = oCliente.DataAttivazione.ToString();
						this.btnSblocca.Enabled = true;
					}
					else
					{
						this.lblCodiceAttivazione.Text = String.Empty;
						this.lblDataAttivazione.Text = String.Empty;
						this.lblMessage.Text="Prodotto non attivato";
					}
					
					this.lblIDAttivazione.Text = oCliente.ID_Attivazione.ToString();
					this.lblCliente.Text = oCliente.Cliente;

				}


			}
			catch (System.Web.Services.Protocols.SoapException oSoap)
			{
				// Any fault the service returns as a SOAP fault is shown as a database error; the
				// general Exception catch has to stay last, after this one and the WebException
				// one.
				MessageBox.Show("Si è verificato un errore sul DataBase. Di seguito il dettaglio dell'errore: \n" + oSoap.Message + "\n" + "Se il problema persiste, contatta il fornitore del programma", "Errore DataBase", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			catch (System.Net.WebException oWe)
			{
				// Transport failures, such as an unreachable endpoint or an HTTP error response,
				// land here.
				MessageBox.Show("Si è verificato un errore nella chiamata al Web Service. Di seguito il dettaglio dell'errore: \n" + oWe.Message + "\n" + "Se il problema persiste, contatta il fornitore del programma", "Errore Web Service", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			catch (Exception oEx)
			{
				MessageBox.Show("Si è verificato un errore. Di seguito il dettaglio: \n" + oEx.Message + "\n" + "Se il problema persiste, contatta il fornitore del programma", "Errore Web Service", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void btnSblocca_Click(object sender, System.EventArgs e)
		{
			try
			{
				wsattivazione.WSAttivazione oW = new wsattivazione.WSAttivazione();

				// Convert.ToInt32 parses the ID shown by the last search, which filled that label
				// in the same branch that enabled this button. Only a return value of exactly 1
				// counts as success; any other number goes to the error box.
				if (oW.SbloccaAttivazione(Convert.ToInt32(this.lblIDAttivazione.Text)) == 1)
				{
					// The re-run search first disables this button again; it is enabled once more
					// only if the refreshed record still has an activation code that is not the
					// empty string.
					MessageBox.Show("Attivazione sbloccata con successo." + "\n" + "Ora è possibilie riattivare il prodotto.", "Sblocco Attivazioni", MessageBoxButtons.OK, MessageBoxIcon.Information);
					//Dal momento che ho sbloccato l'attivazione, aggiorno le info
					btnCerca.PerformClick();
				}
				else
				{
					MessageBox.Show("Si è verificato un problema nello sblocco dell'attivazione", "Sblocco Attivazioni", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			catch (System.Web.Services.Protocols.SoapException oSoap)
			{
				MessageBox.Show("Si è verificato un errore sul DataBase. Di seguito il dettaglio dell'errore: \n" + oSoap.Message + "\n" + "Se il problema persiste, contatta il fornitore del programma", "Errore DataBase", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			catch (System.Net.WebException oWe)
			{
				MessageBox.Show("Si è verificato un errore nella chiamata al Web Service. Di seguito il dettaglio dell'errore: \n" + oWe.Message + "\n" + "Se il problema persiste, contatta il fornitore del programma", "Errore Web Service", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			catch (Exception oEx)
			{
				// Anything else ends here, including a FormatException if the ID label text cannot
				// be parsed.
				MessageBox.Show("Si è verificato un errore. Di seguito il dettaglio: \n" + oEx.Message + "\n" + "Se il problema persiste, contatta il fornitore del programma", "Errore Web Service", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}
	}
}
