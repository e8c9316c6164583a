/*
 * Edits database server entries. A tree on the left shows each HisServer from
 * HisServer.getServerList() by name, with its type and database as child nodes, and the fields on
 * the right edit the one entry held in currentServer. Selecting a node or pressing the new-server
 * button sets currentServer and enables the fields; from then on each field's change handler
 * writes straight into that object. speichern, called from outside, checks the entry, copies the
 * remaining fields, test-opens a HisConnection and only then saves, disables the fields and
 * reloads the tree.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using HisSqlLib;
using MiroRo;
using TaldeVik;

namespace HisGui.WelneVel
{
    public partial class UC_SQLEinstellungen : UserControl
    {
        private List<HisServer> listeServer = null;
        /// <summary>
        /// The entry being edited. The change handlers dereference it, so the input controls must
        /// stay disabled until it is assigned; the designer starts them disabled, and
        /// myControls(true) is only called after it is set.
        /// </summary>
        private HisServer currentServer = null;
        private string iniDatei = null;

        public UC_SQLEinstellungen()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Drops the old list and replaces it with a fresh read from HisServer.getServerList(),
        /// which may leave it null.
        /// </summary>
        private void loadServerListe()
        {
            if (listeServer != null)
                listeServer.Clear();
            listeServer = null;
            listeServer = HisServer.getServerList();
        }
        /// <summary>
        /// Rebuilds the tree from a newly loaded list; tree nodes are later matched to entries by
        /// their top-level text, i.e. the server name.
        /// </summary>
        private void fillServerListe()
        {
            treeView1.Nodes.Clear();
            loadServerListe();
            if (listeServer != null)
            {
                foreach (HisServer hs in listeServer)
                {
                    TreeNode tn = treeView1.Nodes.Add(hs.Name);
                    TreeNode tn2 = tn.Nodes.Add(hs.Typ.ToString());
                    TreeNode tn3 = tn.Nodes.Add(hs.Database);
                }
            }

        }
        /// <summary>
        /// Returns false, without saving, on the first failed check: placeholder name, comma in the
        /// name, unknown type, mismatched password boxes, or a connection that does not open. It
        /// returns true when there is no current entry. The name check ignores case, so the
        /// "**Neu**" text set by the new-server button is caught.
        /// </summary>
        public bool speichern()
        {
            if (currentServer != null)
            {
                if (string.Equals(currentServer.Name, "**NEU**", StringComparison.OrdinalIgnoreCase))
                {
                    MessageBox.Show("Sie müssen einen Namen vergeben");
                    return false;
                }
                if (currentServer.Name.Contains(","))
                {
                    MessageBox.Show("Ungültiges Zeichen ',' im Namen");
                    return false;
                }
                if (currentServer.Typ == HisConnection.DBType.UNBEKANNT)
                {
                    MessageBox.Show("Ungültiger Verbindungstyp");
                    return false;
                }
                if (aI_PWD1.Text != aI_PWD2.Text)
                {
                    MessageBox.Show("Passwortwiederholung fehlerhaft");
                    return false;
                }
                // The password boxes have no change handler, so this is the only place the typed
                // password reaches the entry.
                currentServer.Password = aI_PWD1.Text;
                switch (aI_ServerTyp.Text)
                {
                    case "SQLServer":
                        currentServer.Typ = HisConnection.DBType.SQLServer;
                        break;
                    case "MariaDB":
                        currentServer.Typ = HisConnection.DBType.MariaDB;
                        break;
                    case "Postgres":
                        currentServer.Typ = HisConnection.DBType.Postgres;
                        break;
                    default:
                        currentServer.Typ = HisConnection.DBType.UNBEKANNT;
                        break;

                }
                currentServer.Name = AI_ServerBezeichnung.Text;

                currentServer.Login = !aI_CheckTrusted.Checked;
                currentServer.Server = aI_ServerName.Text;
                // The port box's handler normally keeps digits here, turning an empty box into
                // "0".
                currentServer.Port = Convert.ToInt32(aI_Port.Text);
                currentServer.Database = aI_Database.Text;
                // The connection is opened with the edited values before saving, so unreachable
                // settings are never written.
                HisConnection conn = new HisConnection(currentServer, true);
                if (conn.State != System.Data.ConnectionState.Open)
                {
                    MessageBox.Show("Ungültige Verbindungsdaten...", "Sorry ...", MessageBoxButtons.OK,
                        MessageBoxIcon.Warning);
                    conn.Dispose();
                    return false;
                }
                else
                {
                    conn.close();
                    conn.Dispose();
                }
                if (currentServer.speichern(""))
                {
                    string ss = System.String.Empty;

                    fillServerListe();
                    foreach (HisServer hs in listeServer)
                    {
                        ss += hs.Name + ",";
                    }
                    if (!ss.Contains(currentServer.Name)) ss += currentServer.Name;
                    ss = ss.Trim(',');

                }
                // Inputs stay disabled until a tree node is selected or a new server is created.
                myControls(false);
                fillServerListe();
            }
            return true;
        }

        private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Climbs to the root so that clicking a server's type or database child selects that
            // same server.
            TreeNode serverNode = treeView1.SelectedNode;
            while (serverNode.Parent != null)
                serverNode = serverNode.Parent;
            // The first entry with the node's name wins; if none matches, the previous
            // currentServer stays selected.
            foreach (HisServer hs in listeServer)
            {
                if (hs.Name == serverNode.Text)
                {
                    currentServer = hs;
                    break;
                }
            }
            myControls(true);
            AI_ServerBezeichnung.Text = currentServer.Name;
            // Setting the type text can select the MariaDB item and run its handler, which writes
            // 3306 into the port box; the port is filled later, so the stored port is what
            // remains, e.g. 3307 stays 3307.
            aI_ServerTyp.Text = currentServer.Typ.ToString();
            aI_CheckTrusted.Checked = !currentServer.Login;
            aI_ServerName.Text = currentServer.Server;
            aI_Database.Text = currentServer.Database;
            aI_Port.Text = currentServer.Port.ToString();
            aI_User.Text = currentServer.User;
            aI_PWD1.Text = currentServer.Password;
            aI_PWD2.Text = aI_PWD1.Text;

        }
        /// <summary>
        /// Switches only the nine editing controls; the tree and the new-server button stay usable.
        /// </summary>
        private void myControls(bool enable)
        {
            AI_ServerBezeichnung.Enabled = enable;
            aI_ServerTyp.Enabled = enable;
            aI_CheckTrusted.Enabled = enable;
            aI_ServerName.Enabled = enable;
            aI_Database.Enabled = enable;
            aI_Port.Enabled = enable;
            aI_User.Enabled = enable;
            aI_PWD1.Enabled = enable;
            aI_PWD2.Enabled = enable;



        }
        private void aI_Button1_Click(object sender, EventArgs e)
        {
            // The new entry is not in listeServer until speichern saves it and the tree reloads.
            currentServer = new HisServer();

            myControls(true);
            // Through the name handler this makes currentServer.Name "**Neu**", which speichern
            // rejects until it is renamed.
            AI_ServerBezeichnung.Text = "**Neu**";
            aI_ServerTyp.Text = "UNBEKANNT";
            aI_CheckTrusted.Checked = false;
            aI_ServerName.Text = "";
            aI_Database.Text = "taldevik_";
            // The port handler turns this empty text into "0", so the new entry starts with port
            // 0.
            aI_Port.Text = "";
            aI_User.Text = "hisdbuser";
            // The entry keeps the Verschluesselung result, while the boxes show the plain text
            // returned by Entschluesselung.
            currentServer.Password = MiroRo.QuaneNex.Verschluesselung("<DEFAULT_DB_PASSWORD>");
            aI_PWD1.Text = MiroRo.QuaneNex.Entschluesselung(currentServer.Password);
            aI_PWD2.Text = aI_PWD1.Text;
        }

        private void UC_SQLEinstellungen_Load(object sender, EventArgs e)
        {
            iniDatei = DBCode.GetUSER() + "global.ini";
            loadServerListe();
            fillServerListe();
        }

        /// <summary>
        /// A checked box means trusted login, stored inverted as Login = false; user and password
        /// are then not editable.
        /// </summary>
        private void aI_CheckTrusted_CheckedChanged(object sender, EventArgs e)
        {
            if (aI_CheckTrusted.Checked)
            {
                aI_User.Enabled = false;
                aI_PWD1.Enabled = false;
                aI_PWD2.Enabled = false;
            }
            else
            {
                aI_User.Enabled = true;
                aI_PWD1.Enabled = true;
                aI_PWD2.Enabled = true;
                
            }

        }

        private void AI_ServerBezeichnung_TextChanged(object sender, EventArgs e)
        {
            currentServer.Name = AI_ServerBezeichnung.Text;

        }

        private void aI_ServerName_TextChanged(object sender, EventArgs e)
        {
            currentServer.Server = aI_ServerName.Text;

        }

        private void aI_Database_TextChanged(object sender, EventArgs e)
        {
            currentServer.Database = aI_Database.Text;
        }

        private void aI_Port_TextChanged(object sender, EventArgs e)
        {
            // Assigning Text here runs this handler again with "0", which parses and stores port
            // 0.
            if (aI_Port.Text == "") aI_Port.Text = "0";
            int port;
            // Non-numeric input, e.g. "12a" after a stored 12, is replaced by "12", so the box
            // only keeps parseable values.
            if (int.TryParse(aI_Port.Text, out port)) currentServer.Port = port;
            else aI_Port.Text = currentServer.Port.ToString();
        }

        private void aI_User_TextChanged(object sender, EventArgs e)
        {
            currentServer.User = aI_User.Text;

        }

        /// <summary>
        /// Only MariaDB presets a port: 3306 goes through the port box and its handler into the
        /// entry. SQLServer keeps the current port, and any other text maps to UNBEKANNT.
        /// </summary>
        private void aI_ServerTyp_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (aI_ServerTyp.Text)
            {
                case "SQLServer":
                    currentServer.Typ = HisConnection.DBType.SQLServer;
                    break;
                case "MariaDB":
                    currentServer.Typ = HisConnection.DBType.MariaDB;
                    aI_Port.Text = "3306";
                    break;
                default:
                    currentServer.Typ = HisConnection.DBType.UNBEKANNT;
                    break;

            }
        }


    }
}
