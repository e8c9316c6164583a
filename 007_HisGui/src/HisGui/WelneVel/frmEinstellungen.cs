/*
 * Builds a settings window with a navigation tree on the left and an editing area, groupBox2, on
 * the right, where one user control is docked at a time. A constructor chooses which options to
 * show and can attach name/value parameters to each option. fillTree turns that choice into tree
 * nodes. treeView1_AfterSelect releases the previous panel and maps the selected leaf's Name to a
 * load method that creates or reuses the matching panel. Parameters kept in m_slistParameter are
 * read only when a panel is created, and on OK only the Verzeichnisse and SQL panels are asked to
 * save before the window closes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using HisUsr;
using TaldeVik;
using MiroRo;

namespace HisGui.WelneVel
{
    /// <summary>
    /// Holds one field per panel. A null field means the panel has not been built yet or was
    /// disposed on a later selection change, so every load method tests for null before creating
    /// one.
    /// </summary>
    public class frmEinstellungen : HISForm.AI_Form
    {
        /// <summary>
        /// Set once in fillTree. It is true only when the current user's id equals int.MaxValue,
        /// and it is read only when the two custom-property definition panels are first created, to
        /// choose their constructor arguments.
        /// </summary>
        private bool m_bAdmin;
        /// <summary>
        /// This field and the six below hold panels that treeView1_AfterSelect disposes and clears
        /// on every selection change. Each visit therefore gets a new instance, and nothing entered
        /// on an earlier visit is kept by this form.
        /// </summary>
        private UC_Verzeichnisse myO_Verzeichnisse;
        private UC_SQLEinstellungen myO_SQL;
        private UC_Dorrator_HAttri2Attri myO_dorraTor_HAttri2Attri_Lieferant;
        private UC_Dorrator_HAttri2Attri myO_dorraTor_HAttri2Attri_Warengruppe;
        private UC_Dorrator_HAttri2Attri myO_dorraTor_HAttri2Attri_Farbe;
        private UC_Dorrator_HAttri2Attri myO_dorraTor_HAttri2Attri_Material;
        private UC_Dorrator_HAttri2Attri myO_dorraTor_HAttri2Attri_Saison;
        /// <summary>
        /// The two definition panels are only detached on a selection change, never disposed, so
        /// one instance of each lives for the rest of the form. Each is built on its first visit
        /// using the admin flag.
        /// </summary>
        private UC_CustProps_DefProps myO_CustProps_DefProps;
        private UC_CustProps_DefColls myO_CustProps_DefColls;
        /// <summary>
        /// The twelve attribute mapping panels, one per attribute. Each is created on its first
        /// visit with the CUSTPROPIDS value of its own option and then reused. Before a docked one
        /// is detached, its SpeichernCheck runs and can keep the user on it.
        /// </summary>
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Warengruppe;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Artikelart;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Lieferant;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Farbe;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Material;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Weite;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Form;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Saison;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Signal;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Preisklasse;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Zielgruppe;
        private UC_HisAttri2CustProp myO_HisAttri2CustProp_Herkunft;
        /// <summary>
        /// The three shop panels are created with the ISHOPNR value of their own option. On a
        /// selection change they are detached without any save check and keep their state.
        /// </summary>
        private UC_IShop_HisGroe2ShopGroe myO_IShop_HisGroe2ShopGroe;
        private UC_IShop_HisAttri2ShopKategorie myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe;
        private UC_IShop_HisAttri2ShopKategorie myO_IShop_HisAttri2ShopKategorie_Lieferant;
        /// <summary>
        /// Placeholder panel, docked for any leaf whose Name has no case of its own in the switch
        /// of treeView1_AfterSelect. It is disposed on every selection change.
        /// </summary>
        private UC_Dummy myO_Dummy;

        /// <summary>
        /// InitializeComponent never assigns this, so it stays null and Dispose(bool) only passes
        /// on to base.Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private HISForm.AI_Button btnAbbruch;
        /// <summary>
        /// Leaves are told apart by Name, not Text. AfterSelect switches on SelectedNode.Name and
        /// finds the custom-property root by the key "CustProps".
        /// </summary>
        private TreeView treeView1;
        private GroupBox groupBox1;
        private Panel panel1;
        private HISForm.AI_Button btnOK;
        /// <summary>
        /// The single host for panels. Every load method sets the panel's Parent to this box and
        /// docks it to Fill, and AfterSelect empties it before loading the next one.
        /// </summary>
        private GroupBox groupBox2;

        // nachfolgende Funktionen dienen nur zum Aufruf. Das Füllen des Trees geschieht in fillTree()
        #region Aufruf
        public enum OptionsEnum
        {
            /// <summary>
            /// fillTree treats alle as selecting every node, including the fixed tree that no other
            /// option adds.
            /// </summary>
            alle = 0,
            SQL,
            Verzeichnisse,
            /// <summary>
            /// dorraTor is pinned at 3, the value it would get anyway after Verzeichnisse at
            /// 2.
            /// </summary>
            dorraTor = 3,
            /// <summary>
            /// The mapping options run from 41 to 45. Each selects one child under the dorraTor
            /// root, whose displayed text is cyvimex, and dorraTor selects all five.
            /// </summary>
            dorraTor_HAttri2Attri_Lieferant = 41,
            dorraTor_HAttri2Attri_Warengruppe,
            dorraTor_HAttri2Attri_Farbe,
            dorraTor_HAttri2Attri_Material,
            dorraTor_HAttri2Attri_Saison,
            /// <summary>
            /// CustProps is 50, CustProps_Definition 51, CustProps_HisAttri2CustProp 52, and the
            /// twelve attribute options run from 53 (Warengruppe) to 64 (Herkunft). CustProps
            /// selects all fourteen children. Definition adds only the two definition leaves.
            /// HisAttri2CustProp adds the twelve mapping leaves but not the definitions.
            /// </summary>
            CustProps = 50,
            CustProps_Definition,
            CustProps_HisAttri2CustProp,
            CustProps_HisAttri2CustProp_Warengruppe,
            CustProps_HisAttri2CustProp_Artikelart,
            CustProps_HisAttri2CustProp_Lieferant,
            CustProps_HisAttri2CustProp_Farbe,
            CustProps_HisAttri2CustProp_Material,
            CustProps_HisAttri2CustProp_Weite,
            CustProps_HisAttri2CustProp_Form,
            CustProps_HisAttri2CustProp_Saison,
            CustProps_HisAttri2CustProp_Signal,
            CustProps_HisAttri2CustProp_Preisklasse,
            CustProps_HisAttri2CustProp_Zielgruppe,
            CustProps_HisAttri2CustProp_Herkunft,
            /// <summary>
            /// IShop is 80 and its three mapping options are 81 to 83. IShop alone selects all
            /// three shop children.
            /// </summary>
            IShop = 80,
            IShop_HisGroe2ShopGroe,
            IShop_HisAttri2ShopKategorie_IShopWarengruppe,
            IShop_HisAttri2ShopKategorie_Lieferant
        }
        /// <summary>
        /// Parameters per option, stored as name to value. The outer list orders options by numeric
        /// value. The inner list compares names with the default string comparer, which is
        /// case-sensitive, so the load methods find only the exact keys FIRMA, CUSTPROPIDS and
        /// ISHOPNR.
        /// </summary>
        private SortedList<OptionsEnum, SortedList<string, string>> m_slistParameter = new SortedList<OptionsEnum, SortedList<string, string>>();

        /// <summary>
        /// With no argument the option is alle, which builds the whole tree. InitializeComponent
        /// must run first because it creates treeView1, and fillTree adds nodes to it.
        /// </summary>
        public frmEinstellungen(OptionsEnum Aufruftyp = OptionsEnum.alle)
        {

            this.InitializeComponent();
            // Wraps the single option in a list so that all three constructors build the tree
            // through the same fillTree.
            List<OptionsEnum> listAufruftyp = new List<OptionsEnum>();
            listAufruftyp.Add(Aufruftyp);
            fillTree(listAufruftyp);
        }
        /// <summary>
        /// Shows the union of the given options. Their order in the list does not matter: fillTree
        /// only tests Contains and always adds roots in the same fixed order. An empty list gives
        /// an empty tree, and a null list fails at fillTree's first Contains call.
        /// </summary>
        public frmEinstellungen(List<OptionsEnum> listAufruftypen)
        {
            this.InitializeComponent();
            fillTree(listAufruftypen);
        }
        /// <summary>
        /// Every key becomes a selected option, even one whose inner list is empty. Every
        /// name/value pair is stored through addParameter before the tree is built. Example:
        /// {IShop_HisGroe2ShopGroe: {ISHOPNR: "7"}} shows only the iShop root with its size-mapping
        /// child, and that panel is later created with "7".
        /// </summary>
        public frmEinstellungen(SortedList<OptionsEnum, SortedList<String, String>> slistAufruftypenParameter)
        {
            this.InitializeComponent();
            List<OptionsEnum> listAufruftypen = new List<OptionsEnum>();
            foreach (KeyValuePair<OptionsEnum, SortedList<String, String>> kvpParameter in slistAufruftypenParameter)
            {
                listAufruftypen.Add(kvpParameter.Key);
                foreach (KeyValuePair<String, String> kvpValue in kvpParameter.Value)
                {
                    // Goes through addParameter, so a name repeated across calls keeps its last
                    // value, just as for callers outside the form.
                    addParameter(kvpParameter.Key, kvpValue.Key, kvpValue.Value);
                }
            }
            fillTree(listAufruftypen);
        }
        /// <summary>
        /// Inserts or overwrites: the option's inner list is created on first use, and a repeated
        /// name keeps its last value, so "A" then "B" under the same name leaves "B". The method is
        /// public and can be called after construction, but a panel reads its parameter only when
        /// it is created. The cyvimex mapping panels are rebuilt on every visit and see later
        /// values. Custom-property and shop panels keep the value they read on their first visit.
        /// </summary>
        public void addParameter(OptionsEnum iAufruftyp, String strName, String strWert)
        {
            // Both ContainsKey tests are needed because the SortedList indexer throws
            // KeyNotFoundException when it reads a missing key.
            if (!m_slistParameter.ContainsKey(iAufruftyp))
            {
                m_slistParameter.Add(iAufruftyp, new SortedList<string, string>());
            }
            if (!m_slistParameter[iAufruftyp].ContainsKey(strName))
            {
                m_slistParameter[iAufruftyp].Add(strName, strWert);
            }
            else
            {
                m_slistParameter[iAufruftyp][strName] = strWert;
            }
        }
        #endregion
        // Das Füllen des Trees und das Laden der enstprechend gewünschten Panels
        #region Ticket123562
        private void fillTree(List<OptionsEnum> listAufruftypen)
        {
            // Called only from the constructors, and it only appends nodes, so roots appear in a
            // fixed order: Verzeichnisse, SQL, the fixed tree (alle only), then the cyvimex,
            // custom-property and shop groups. A group builder runs only when at least one of its
            // options is present, and each such option adds at least one child, so no group root
            // is left empty. The admin flag is computed here, before any panel can be loaded.
            m_bAdmin = ((USR_User)USR_HisMandant.Exemplar()).GetId() == int.MaxValue;
            /******************************************************
             * Panel "Verzeichnisse"
             * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) || listAufruftypen.Contains(OptionsEnum.Verzeichnisse))
            {
                // Adds the Verzeichnisse leaf for alle or for the Verzeichnisse option alone.
                createTreeNode1_Verzeichnisse();
            }
            /******************************************************
            * Panel "SQL"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) || listAufruftypen.Contains(OptionsEnum.SQL))
            {
                createTreeNode2_SQL();
            }
            /******************************************************
             * Baum komplett
             * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle))
            {
                // The fixed tree below is added only for alle. None of its leaf Names has a case
                // in AfterSelect, so selecting any of them docks the placeholder. The two-argument
                // Add sets both Name and Text. A single-argument Add, as for Ausdruck or
                // Artikelparameter, sets only the Text and leaves Name empty, which is enough for
                // parents because AfterSelect only expands or collapses them.
                TreeNode put_TreeNode = treeView1.Nodes.Add("Darstellung", "Darstellung");
                put_TreeNode.Nodes.Add("Darstellung_StammdantenanzeigeArtikel", "Stammdantenanzeige");
                put_TreeNode.Nodes.Add("Darstellung_StammdantenanzeigeKunden", "Stammdantenanzeige Kunden");
                put_TreeNode.Nodes.Add("Darstellung_Bildkategorien", "Bildkategorien");

                // Chains two Adds, so the text-only root Ausdruck gets a single child. Because
                // that root has exactly one child, selecting it expands it and moves the selection
                // on to Etikettenarten, which then shows the placeholder.
                treeView1.Nodes.Add("Ausdruck").Nodes.Add("Ausdruck_Etikettenarten", "Etikettenarten");

                put_TreeNode = treeView1.Nodes.Add("Artikelparameter");
                put_TreeNode.Nodes.Add("Artikelparameter_Artikelarten", "Artikelarten");

                put_TreeNode.Nodes.Add("Artikelparameter_DefinitionArtikelnummer", "Definition Artikelnummer");
                put_TreeNode.Nodes.Add("Artikelparameter_Einlagearten", "Einlagearten");
                put_TreeNode.Nodes.Add("Artikelparameter_Entnahmearten", "Entnahmearten");
                put_TreeNode.Nodes.Add("Artikelparameter_Farben", "Farben");
                put_TreeNode.Nodes.Add("Artikelparameter_FEDASWarengruppen", "FEDAS Warengruppen");
                put_TreeNode.Nodes.Add("Artikelparameter_Formen", "Formen");
                put_TreeNode.Nodes.Add("Artikelparameter_Gesamtgroessengaenge", "Gesamtgrößengänge");
                put_TreeNode.Nodes.Add("Artikelparameter_Groessengaenge", "Größengänge");
                put_TreeNode.Nodes.Add("Artikelparameter_Lieferanten", "Hersteller/Lieferanten/Marken");
                put_TreeNode.Nodes.Add("Artikelparameter_Materialien", "Materialien");
                put_TreeNode.Nodes.Add("Artikelparameter_Preisaktionen", "Preisaktionen");
                put_TreeNode.Nodes.Add("Artikelparameter_Preisklassen", "Preisklassen");
                put_TreeNode.Nodes.Add("Artikelparameter_Saisons", "Saisons");
                put_TreeNode.Nodes.Add("Artikelparameter_Signale", "Signale");
                put_TreeNode.Nodes.Add("Artikelparameter_Verteilschluessel", "Verteilschlüssel");
                put_TreeNode.Nodes.Add("Artikelparameter_Warengruppen", "Warengruppen");
                put_TreeNode.Nodes.Add("Artikelparameter_Weiten", "Weiten");
                put_TreeNode.Nodes.Add("Artikelparameter_Zielgruppen", "Zielgruppen");

                put_TreeNode = treeView1.Nodes.Add("EAS", "EAS");
                put_TreeNode.Nodes.Add("EAS_Farben", "EAS-Farben");
                put_TreeNode.Nodes.Add("EAS_Materialien", "EAS-Materialien");
                put_TreeNode.Nodes.Add("EAS_Warengruppen", "EAS-Warengruppen");

                put_TreeNode = treeView1.Nodes.Add("Reklamation", "Reklamation");
                put_TreeNode.Nodes.Add("Reklamation_Fehlerbeschreibung1", "Fehlerbeschreibung 1");
                put_TreeNode.Nodes.Add("Reklamation_Fehlerbeschreibung2", "Fehlerbeschreibung 2");
                put_TreeNode.Nodes.Add("Reklamation_Fehlerart", "Fehlerart");
                put_TreeNode.Nodes.Add("Reklamation_Erledigungsart", "Erledigungsart");
                put_TreeNode.Nodes.Add("Reklamation_Versandart", "Versandart");
                put_TreeNode.Nodes.Add("Reklamation_Textbaustein", "Textbaustein");
                put_TreeNode.Nodes.Add("Reklamation_Reklamatinstext", "Reklamatinstext");
                // Single-argument Add: the Text is "Reklamation_Mahnschreiben" as written and the
                // Name is empty. This node is the parent of the three reminder letters, so
                // selecting it only toggles expansion.
                TreeNode node = put_TreeNode.Nodes.Add("Reklamation_Mahnschreiben");
                node.Nodes.Add("Reklamation_Mahnschreiben_Mahnschreiben1", "Mahnschreiben 1");
                node.Nodes.Add("Reklamation_Mahnschreiben_Mahnschreiben2", "Mahnschreiben 2");
                node.Nodes.Add("Reklamation_Mahnschreiben_Mahnschreiben3", "Mahnschreiben 3");
                // A leaf named Einstellungen under Reklamation. It has no case in the switch, so
                // it loads the placeholder.
                put_TreeNode.Nodes.Add("Einstellungen", "Einstellungen");

                // A root whose Name starts with Einstellungen_ but whose Text is
                // Warenverschiebung. AfterSelect sees only the Name.
                put_TreeNode = treeView1.Nodes.Add("Einstellungen_Warenverschiebung", "Warenverschiebung");
                put_TreeNode.Nodes.Add("Einstellungen_Lieferscheindruck", "Lieferscheindruck");
                put_TreeNode.Nodes.Add("Einstellungen_Ausschlussliste", "Ausschlussliste");
                put_TreeNode.Nodes.Add("Einstellungen_Barcodeverschiebung", "Barcodeverschiebung");

                // Kreditkarten, EC-Karten, Währungen and Kalkulation are childless roots, so
                // selecting any of them goes straight to the placeholder panel.
                treeView1.Nodes.Add("Kreditkarten", "Kreditkarten");

                treeView1.Nodes.Add("ECKarten", "EC-Karten");

                treeView1.Nodes.Add("Waehrungen", "Währungen");

                put_TreeNode = treeView1.Nodes.Add("Eckpreise");
                put_TreeNode.Nodes.Add("Eckpreise_EckpreiseVK1", "Eckpreise VK1");
                put_TreeNode.Nodes.Add("Eckpreise_EckpreiseVK2", "Eckpreise VK2");
                put_TreeNode.Nodes.Add("Eckpreise_EckpreiseVK3", "Eckpreise VK3");

                put_TreeNode = treeView1.Nodes.Add("Unternehmensdaten");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Bankverbindungen", "Bankverbindungen");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Benutzer", "Benutzer");
                put_TreeNode.Nodes.Add("Unternehmensdaten_EMailAbsender ", "EMail Absender für die Kassen");
                put_TreeNode.Nodes.Add("Unternehmensdaten_EMailEmpfaenger ", "EMail Empfänger für die Kassen");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Filialen", "Filialen");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Filialgruppen", "Filialgruppen");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Firmen", "Firmen");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Mandanten", "Mandanten");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Personal", "Personal");
                put_TreeNode.Nodes.Add("Unternehmensdaten_Sprachen", "Sprachen");

                put_TreeNode = treeView1.Nodes.Add("Systemeinstellungen");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Barcode", "Barcode");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Datenaustausch", "Datenaustausch");
                put_TreeNode.Nodes.Add("Systemeinstellungen_DispositionWareneingang", "Disposition / Wareneingang");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Etiketten", "Etiketten");
                put_TreeNode.Nodes.Add("Systemeinstellungen_ILNImport", "ILN-Import");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Lagerort", "Lagerort");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Lizenzeinstellungen", "Lizenzeinstellungen");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Provisionsberechnung", "Provisionsberechnung");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Sonstiges", "Sonstiges");
                put_TreeNode.Nodes.Add("Systemeinstellungen_SSAGParameter", "SSAG Parameter");
                put_TreeNode.Nodes.Add("Systemeinstellungen_VerfuegbarerBestand", "Verfügbarer Bestand");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Verkaufserfassung", "Verkaufserfassung");
                put_TreeNode.Nodes.Add("Systemeinstellungen_Warenverteilung", "Warenverteilung");

                treeView1.Nodes.Add("Kalkulation", "Kalkulation");

                put_TreeNode = treeView1.Nodes.Add("Texte", "Texte");
                put_TreeNode.Nodes.Add("Texte_Bestellung", "Bestellung");
                // Reuses the node variable from the Reklamation branch for the text-only parent
                // Mahnung, under which the three level leaves are added.
                node = put_TreeNode.Nodes.Add("Mahnung");
                node.Nodes.Add("Texte_Mahnung_Stufe1", "Stufe 1");
                node.Nodes.Add("Texte_Mahnung_Stufe1", "Stufe 2");
                node.Nodes.Add("Texte_Mahnung_Stufe1", "Stufe 3");
                put_TreeNode.Nodes.Add("Texte_Stornierung", "Stornierung");

                // This root holds only placeholder leaves. The shop mapping panels live under the
                // separate root that createTreeNode21_IShop adds later.
                put_TreeNode = treeView1.Nodes.Add("iShop", "Internet-Shop");
                put_TreeNode.Nodes.Add("iShop_Einstellungen", "i-Einstellungen");
                put_TreeNode.Nodes.Add("iShop_Farben", "i-Farben");
                put_TreeNode.Nodes.Add("iShop_Kategorien", "i-Kategorien");
                put_TreeNode.Nodes.Add("iShop_Materialien", "i-Materialien");
                put_TreeNode.Nodes.Add("iShop_Shops", "i-Shops");
                put_TreeNode.Nodes.Add("iShop_Warengruppen", "i-Warengruppen");

            }

            /******************************************************
             * Komponente HAttri2Attri
             * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Lieferant) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Warengruppe) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Farbe) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Material) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Saison))
            {
                // Any of the six cyvimex options leads here. The builder repeats the per-child
                // test, so, for example, dorraTor_HAttri2Attri_Farbe alone yields the root with
                // just Farben under it.
                createTreeNode19_dorraTor(listAufruftypen);
            }

            /******************************************************
             * Komponente CustProps
             * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_Definition) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Warengruppe) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Artikelart) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Lieferant) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Farbe) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Material) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Weite) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Form) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Saison) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Signal) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Preisklasse) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Zielgruppe) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Herkunft)
                )
            {
                // Any of the sixteen custom-property options leads here. The builder decides which
                // of the fourteen children to add.
                createTreeNode20_CustProps(listAufruftypen);
            }

            /******************************************************
             * Komponente IShop
             * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.IShop) ||
                listAufruftypen.Contains(OptionsEnum.IShop_HisGroe2ShopGroe) ||
                listAufruftypen.Contains(OptionsEnum.IShop_HisAttri2ShopKategorie_IShopWarengruppe) ||
                listAufruftypen.Contains(OptionsEnum.IShop_HisAttri2ShopKategorie_Lieferant)
                )
            {
                // Any of the four shop options leads here. The builder adds only the matching
                // mapping children.
                createTreeNode21_IShop(listAufruftypen);
            }
        }
        #endregion

        /******************************************************
         * Panel "Verzeichnisse"
         * *************************************************** */
        #region Panel "Verzeichnisse"
        private void createTreeNode1_Verzeichnisse()
        {
            // Root leaf named Verzeichnisse. That Name is the switch case that loads
            // UC_Verzeichnisse.
            treeView1.Nodes.Add("Verzeichnisse", "Verzeichnisse");
        }
        /// <summary>
        /// Creates UC_Verzeichnisse if the field is null and docks it into groupBox2. The field is
        /// null whenever this runs, because AfterSelect disposes and clears it just before the
        /// switch, so each visit builds a new control. Unlike the mapping loaders, it does not hide
        /// groupBox2 while docking.
        /// </summary>
        private void loadTreeNode1_Verzeichnisse()
        {
            if (myO_Verzeichnisse == null)
            {
                myO_Verzeichnisse = new UC_Verzeichnisse();
            }
            myO_Verzeichnisse.Parent = groupBox2;
            myO_Verzeichnisse.Dock = DockStyle.Fill;
        }
        #endregion

        /******************************************************
        * Panel "SQL"
        * *************************************************** */
        #region Panel "SQL"
        private void createTreeNode2_SQL()
        {
            // Root leaf named SQL, matched by the SQL case in the switch.
            treeView1.Nodes.Add("SQL", "SQL");
        }
        /// <summary>
        /// Same pattern as the Verzeichnisse panel. AfterSelect has just disposed and cleared the
        /// field, so each visit builds a new UC_SQLEinstellungen. Its edits are saved only if OK is
        /// pressed while it is the panel shown.
        /// </summary>
        private void loadTreeNode2_SQL()
        {
            if (myO_SQL == null)
            {
                myO_SQL = new UC_SQLEinstellungen();
            }
            myO_SQL.Parent = groupBox2;
            myO_SQL.Dock = DockStyle.Fill;
        }
        #endregion


        /******************************************************
        * HAttri2Attri
        * *************************************************** */
        #region Komponente => HAttri2Attri
        private void createTreeNode19_dorraTor(List<OptionsEnum> listAufruftypen)
        {
            // The group root has the Name dorraTor and the displayed Text cyvimex. Each child
            // below is added when alle, dorraTor or the child's own option is present, and its
            // Name matches a switch case in AfterSelect.
            TreeNode put_TreeNode = treeView1.Nodes.Add("dorraTor", "cyvimex");

            /******************************************************
            * Panel "dorraTor_HAttri2Attri_Lieferant"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Lieferant)
                )
            {
                put_TreeNode.Nodes.Add("dorraTor_HAttri2Attri_Lieferant", "Lieferanten");
            }
            /******************************************************
            * Panel "dorraTor_HAttri2Attri_Warengruppe"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Warengruppe)
                )
            {
                put_TreeNode.Nodes.Add("dorraTor_HAttri2Attri_Warengruppe", "Warengruppen");
            }
            /******************************************************
            * Panel "dorraTor_HAttri2Attri_Farbe"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor) ||
                listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Farbe)
                )
            {
                put_TreeNode.Nodes.Add("dorraTor_HAttri2Attri_Farbe", "Farben");
            }
            /******************************************************
            * Panel "dorraTor_HAttri2Attri_Material"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                 listAufruftypen.Contains(OptionsEnum.dorraTor) ||
                 listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Material)
                 )
            {
                put_TreeNode.Nodes.Add("dorraTor_HAttri2Attri_Material", "Materialien");
            }
            /******************************************************
            * Panel "dorraTor_HAttri2Attri_Saison"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                 listAufruftypen.Contains(OptionsEnum.dorraTor) ||
                 listAufruftypen.Contains(OptionsEnum.dorraTor_HAttri2Attri_Saison)
                 )
            {
                put_TreeNode.Nodes.Add("dorraTor_HAttri2Attri_Saison", "Saison");
            }


        }
        /// <summary>
        /// Hides groupBox2, builds the supplier mapping panel, docks it and shows the box again.
        /// The field is null on every call because AfterSelect disposes it on each selection
        /// change. The panel is therefore rebuilt per visit and re-reads its FIRMA value each time.
        /// </summary>
        private void loadTreeNode19_dorraTor_HAttri2Attri_Lieferant()
        {
            groupBox2.Visible = false;
            if (myO_dorraTor_HAttri2Attri_Lieferant == null)
            {
                // With no "FIRMA" parameter for this exact option, the panel gets an empty string.
                // A parameter stored under the parent option dorraTor is never read here.
                String strLBS = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.dorraTor_HAttri2Attri_Lieferant) && m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Lieferant].ContainsKey("FIRMA"))
                {
                    // Copies the stored value at creation time. This panel holds no further link
                    // to m_slistParameter.
                    strLBS = m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Lieferant]["FIRMA"];
                }
                myO_dorraTor_HAttri2Attri_Lieferant = new UC_Dorrator_HAttri2Attri(UC_Dorrator_HAttri2Attri.HISAttributTyp.Lieferant, strLBS);
            }
            myO_dorraTor_HAttri2Attri_Lieferant.Parent = groupBox2;
            myO_dorraTor_HAttri2Attri_Lieferant.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
    
        /// <summary>
        /// Same steps as the supplier loader, for the Warengruppe attribute. The FIRMA value is
        /// read from dorraTor_HAttri2Attri_Warengruppe only, and an empty string is passed when it
        /// is absent.
        /// </summary>
        private void loadTreeNode19_dorraTor_HAttri2Attri_Warengruppe()
        {
            groupBox2.Visible = false;
            if (myO_dorraTor_HAttri2Attri_Warengruppe == null)
            {
                String strLBS = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.dorraTor_HAttri2Attri_Warengruppe) && m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Warengruppe].ContainsKey("FIRMA"))
                {
                    strLBS = m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Warengruppe]["FIRMA"];
                }
                myO_dorraTor_HAttri2Attri_Warengruppe = new UC_Dorrator_HAttri2Attri(UC_Dorrator_HAttri2Attri.HISAttributTyp.Warengruppe, strLBS);
            }
            myO_dorraTor_HAttri2Attri_Warengruppe.Parent = groupBox2;
            myO_dorraTor_HAttri2Attri_Warengruppe.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }

        /// <summary>
        /// Same steps for the Farbe attribute. Its FIRMA value comes from its own option, and the
        /// panel is rebuilt on every visit.
        /// </summary>
        private void loadTreeNode19_dorraTor_HAttri2Attri_Farbe()
        {
            groupBox2.Visible = false;
            if (myO_dorraTor_HAttri2Attri_Farbe == null)
            {
                String strLBS = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.dorraTor_HAttri2Attri_Farbe) && m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Farbe].ContainsKey("FIRMA"))
                {
                    strLBS = m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Farbe]["FIRMA"];
                }
                myO_dorraTor_HAttri2Attri_Farbe = new UC_Dorrator_HAttri2Attri(UC_Dorrator_HAttri2Attri.HISAttributTyp.Farbe, strLBS);
            }
            myO_dorraTor_HAttri2Attri_Farbe.Parent = groupBox2;
            myO_dorraTor_HAttri2Attri_Farbe.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
  
        /// <summary>
        /// Same steps for the Material attribute, with the FIRMA value of
        /// dorraTor_HAttri2Attri_Material, or an empty string.
        /// </summary>
        private void loadTreeNode19_dorraTor_HAttri2Attri_Material()
        {
            groupBox2.Visible = false;
            if (myO_dorraTor_HAttri2Attri_Material == null)
            {
                String strLBS = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.dorraTor_HAttri2Attri_Material) && m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Material].ContainsKey("FIRMA"))
                {
                    strLBS = m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Material]["FIRMA"];
                }
                myO_dorraTor_HAttri2Attri_Material = new UC_Dorrator_HAttri2Attri(UC_Dorrator_HAttri2Attri.HISAttributTyp.Material, strLBS);
            }
            myO_dorraTor_HAttri2Attri_Material.Parent = groupBox2;
            myO_dorraTor_HAttri2Attri_Material.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
     
        /// <summary>
        /// Same steps for the Saison attribute, with the FIRMA value of
        /// dorraTor_HAttri2Attri_Saison, or an empty string.
        /// </summary>
        private void loadTreeNode19_dorraTor_HAttri2Attri_Saison()
        {
            groupBox2.Visible = false;
            if (myO_dorraTor_HAttri2Attri_Saison == null)
            {
                String strLBS = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.dorraTor_HAttri2Attri_Saison) && m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Saison].ContainsKey("FIRMA"))
                {
                    strLBS = m_slistParameter[OptionsEnum.dorraTor_HAttri2Attri_Saison]["FIRMA"];
                }
                myO_dorraTor_HAttri2Attri_Saison = new UC_Dorrator_HAttri2Attri(UC_Dorrator_HAttri2Attri.HISAttributTyp.Saison, strLBS);
            }
            myO_dorraTor_HAttri2Attri_Saison.Parent = groupBox2;
            myO_dorraTor_HAttri2Attri_Saison.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
       
        #endregion

        /******************************************************
        * CustProps
        * *************************************************** */
        #region Komponente => CustProps
        private void createTreeNode20_CustProps(List<OptionsEnum> listAufruftypen)
        {
            // The root Name must stay CustProps, and the node must stay at the top level.
            // AfterSelect finds the mapping nodes again through treeView1.Nodes["CustProps"] when
            // SpeichernCheck returns Cancel. The displayed text is Zusätzliche Stammdaten.
            TreeNode put_TreeNode = treeView1.Nodes.Add("CustProps", "Zusätzliche Stammdaten");

            /******************************************************
            * Panel "Definition"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_Definition)
                )
            {
                // One option adds both definition leaves. There is no separate option for each,
                // and CustProps_HisAttri2CustProp does not add them.
                put_TreeNode.Nodes.Add("CustProps_DefProps", "Definition Artikel-Attribute");
                put_TreeNode.Nodes.Add("CustProps_DefColls", "Definition Auswahl-Listen");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Artikelart"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Artikelart)
                )
            {
                // Mapping children are added in the order written here, which differs from the
                // enum order. Each appears for alle, CustProps, CustProps_HisAttri2CustProp or its
                // own option.
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Artikelart", "Artikelarten");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Farbe"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Farbe)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Farbe", "Farben");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Form"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Form)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Form", "Formen");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Herkunft"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Herkunft)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Herkunft", "Herkunftsland");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Lieferant"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Lieferant)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Lieferant", "Hersteller / Lieferanten / Marken");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Material"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Material)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Material", "Materialien");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Saison"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Saison)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Saison", "Saisons");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Preisklasse"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Preisklasse)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Preisklasse", "Preisklassen");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Signal"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Signal)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Signal", "Signale");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Warengruppe"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Warengruppe)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Warengruppe", "Warengruppen");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Weite"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Weite)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Weite", "Weiten");
            }
            /******************************************************
            * Panel "CustProps_HisAttri2CustProp_Zielgruppe"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.CustProps) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp) ||
                listAufruftypen.Contains(OptionsEnum.CustProps_HisAttri2CustProp_Zielgruppe)
                )
            {
                put_TreeNode.Nodes.Add("CustProps_HisAttri2CustProp_Zielgruppe", "Zielgruppen");
            }
        }
        /// <summary>
        /// Builds the definition panel once. AfterSelect only detaches this field and never
        /// disposes it, so the argument set chosen here holds for the form's lifetime. Admins
        /// (m_bAdmin true) get 1, 1, 1 and everyone else 0, 2, 0, and the control interprets these
        /// values. On later visits the existing instance is re-docked as it is.
        /// </summary>
        private void loadTreeNode20_CustProps_DefProps()
        {
            groupBox2.Visible = false;
            if (myO_CustProps_DefProps == null)
            {
                if (m_bAdmin)
                {
                    myO_CustProps_DefProps = new UC_CustProps_DefProps(1, 1, 1);
                }
                else
                {
                    myO_CustProps_DefProps = new UC_CustProps_DefProps(0, 2, 0);
                }
            }
            myO_CustProps_DefProps.Parent = groupBox2;
            myO_CustProps_DefProps.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Same as the definition panel above, for the selection lists: built once with the same
        /// two argument sets, chosen by m_bAdmin, then only re-docked.
        /// </summary>
        private void loadTreeNode20_CustProps_DefColls()
        {
            groupBox2.Visible = false;
            if (myO_CustProps_DefColls == null)
            {
                if (m_bAdmin)
                {
                    myO_CustProps_DefColls = new UC_CustProps_DefColls(1, 1, 1);
                }
                else
                {
                    myO_CustProps_DefColls = new UC_CustProps_DefColls(0, 2, 0);
                }
            }
            myO_CustProps_DefColls.Parent = groupBox2;
            myO_CustProps_DefColls.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Created on the first visit only. Afterwards the same instance is re-docked with its
        /// unsaved state. The CUSTPROPIDS value is therefore read once, and a later addParameter
        /// call for this option does not reach the panel. Without the parameter, the panel gets an
        /// empty string.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Warengruppe()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Warengruppe == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Warengruppe) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Warengruppe].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Warengruppe]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Warengruppe = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Warengruppe, strListenIDs);
            }
            myO_HisAttri2CustProp_Warengruppe.Parent = groupBox2;
            myO_HisAttri2CustProp_Warengruppe.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Artikelart variant: same lazy creation and reuse. The CUSTPROPIDS value is read from
        /// CustProps_HisAttri2CustProp_Artikelart only, so a value stored under CustProps or
        /// CustProps_HisAttri2CustProp is not consulted.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Artikelart()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Artikelart == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Artikelart) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Artikelart].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Artikelart]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Artikelart = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Artikelart, strListenIDs);
            }
            myO_HisAttri2CustProp_Artikelart.Parent = groupBox2;
            myO_HisAttri2CustProp_Artikelart.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Lieferant variant, with HISAttributTyp.Lieferant and this option's CUSTPROPIDS value,
        /// read on the first visit only.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Lieferant()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Lieferant == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Lieferant) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Lieferant].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Lieferant]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Lieferant = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Lieferant, strListenIDs);
            }
            myO_HisAttri2CustProp_Lieferant.Parent = groupBox2;
            myO_HisAttri2CustProp_Lieferant.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Farbe variant: built once, then reused with whatever was entered earlier.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Farbe()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Farbe == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Farbe) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Farbe].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Farbe]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Farbe = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Farbe, strListenIDs);
            }
            myO_HisAttri2CustProp_Farbe.Parent = groupBox2;
            myO_HisAttri2CustProp_Farbe.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Material variant, with the same read-once rule for CUSTPROPIDS.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Material()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Material == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Material) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Material].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Material]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Material = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Material, strListenIDs);
            }
            myO_HisAttri2CustProp_Material.Parent = groupBox2;
            myO_HisAttri2CustProp_Material.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Weite variant, created on the first visit with an empty string when no CUSTPROPIDS value
        /// was stored for this option.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Weite()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Weite == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Weite) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Weite].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Weite]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Weite = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Weite, strListenIDs);
            }
            myO_HisAttri2CustProp_Weite.Parent = groupBox2;
            myO_HisAttri2CustProp_Weite.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Form variant, same lazy creation and reuse.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Form()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Form == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Form) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Form].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Form]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Form = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Form, strListenIDs);
            }
            myO_HisAttri2CustProp_Form.Parent = groupBox2;
            myO_HisAttri2CustProp_Form.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Saison variant, same lazy creation and reuse.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Saison()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Saison == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Saison) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Saison].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Saison]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Saison = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Saison, strListenIDs);
            }
            myO_HisAttri2CustProp_Saison.Parent = groupBox2;
            myO_HisAttri2CustProp_Saison.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Signal variant, same lazy creation and reuse.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Signal()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Signal == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Signal) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Signal].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Signal]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Signal = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Signal, strListenIDs);
            }
            myO_HisAttri2CustProp_Signal.Parent = groupBox2;
            myO_HisAttri2CustProp_Signal.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Preisklasse variant, same lazy creation and reuse.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Preisklasse()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Preisklasse == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Preisklasse) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Preisklasse].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Preisklasse]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Preisklasse = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Preisklasse, strListenIDs);
            }
            myO_HisAttri2CustProp_Preisklasse.Parent = groupBox2;
            myO_HisAttri2CustProp_Preisklasse.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Zielgruppe variant, same lazy creation and reuse.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Zielgruppe()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Zielgruppe == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Zielgruppe) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Zielgruppe].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Zielgruppe]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Zielgruppe = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Zielgruppe, strListenIDs);
            }
            myO_HisAttri2CustProp_Zielgruppe.Parent = groupBox2;
            myO_HisAttri2CustProp_Zielgruppe.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Herkunft variant, same lazy creation and reuse.
        /// </summary>
        private void loadTreeNode20_CustProps_HisAttri2CustProp_Herkunft()
        {
            groupBox2.Visible = false;
            if (myO_HisAttri2CustProp_Herkunft == null)
            {
                String strListenIDs = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.CustProps_HisAttri2CustProp_Herkunft) && m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Herkunft].ContainsKey("CUSTPROPIDS"))
                {
                    strListenIDs = m_slistParameter[OptionsEnum.CustProps_HisAttri2CustProp_Herkunft]["CUSTPROPIDS"];
                }
                myO_HisAttri2CustProp_Herkunft = new UC_HisAttri2CustProp(UC_HisAttri2CustProp.HISAttributTyp.Herkunft, strListenIDs);
            }
            myO_HisAttri2CustProp_Herkunft.Parent = groupBox2;
            myO_HisAttri2CustProp_Herkunft.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        #endregion

        /******************************************************
        * IShop
        * *************************************************** */
        #region Komponente => IShop
        private void createTreeNode21_IShop(List<OptionsEnum> listAufruftypen)
        {
            // Root with Name and Text iShop. Its children's Names match the three shop cases in
            // AfterSelect.
            TreeNode put_TreeNode = treeView1.Nodes.Add("iShop", "iShop");

            /******************************************************
            * Panel "IShop_HisGroe2ShopGroe"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.IShop) ||
                listAufruftypen.Contains(OptionsEnum.IShop_HisGroe2ShopGroe)
                )
            {
                put_TreeNode.Nodes.Add("iShop_HisGroe2ShopGroe", "Groessen-Mapping");
            }
            /******************************************************
            * Panel "IShop_HisAttri2ShopKategorie_IShopWarengruppe"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.IShop) ||
                listAufruftypen.Contains(OptionsEnum.IShop_HisAttri2ShopKategorie_IShopWarengruppe)
                )
            {
                put_TreeNode.Nodes.Add("iShop_HisAttri2ShopKategorie_IShopWarengruppe", "Warengruppen-Kategorien-Mapping");
            }
            /******************************************************
            * Panel "IShop_HisAttri2ShopKategorie_Lieferant"
            * *************************************************** */
            if (listAufruftypen.Contains(OptionsEnum.alle) ||
                listAufruftypen.Contains(OptionsEnum.IShop) ||
                listAufruftypen.Contains(OptionsEnum.IShop_HisAttri2ShopKategorie_Lieferant)
                )
            {
                put_TreeNode.Nodes.Add("iShop_HisAttri2ShopKategorie_Lieferant", "Lieferanten-Kategorien-Mapping");
            }
        }
       
        /// <summary>
        /// Creates the size-mapping panel on the first visit with its own option's ISHOPNR value,
        /// or an empty string if none is stored. It is reused afterwards because AfterSelect only
        /// detaches it. Example: after addParameter(IShop_HisGroe2ShopGroe, "ISHOPNR", "7") and a
        /// first visit, the panel holds "7", and changing the parameter later does not reach it.
        /// </summary>
        private void loadTreeNode21_IShop_HisGroe2ShopGroe()
        {
            groupBox2.Visible = false;
            if (myO_IShop_HisGroe2ShopGroe == null)
            {
                String strIShopNr = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.IShop_HisGroe2ShopGroe) && m_slistParameter[OptionsEnum.IShop_HisGroe2ShopGroe].ContainsKey("ISHOPNR"))
                {
                    strIShopNr = m_slistParameter[OptionsEnum.IShop_HisGroe2ShopGroe]["ISHOPNR"];
                }
                myO_IShop_HisGroe2ShopGroe = new UC_IShop_HisGroe2ShopGroe(strIShopNr);
            }
            myO_IShop_HisGroe2ShopGroe.Parent = groupBox2;
            myO_IShop_HisGroe2ShopGroe.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Category mapping for the IShopWarengruppe attribute. ISHOPNR is read from
        /// IShop_HisAttri2ShopKategorie_IShopWarengruppe at creation only, then the panel is
        /// reused.
        /// </summary>
        private void loadTreeNode21_IShop_HisAttri2ShopKategorie_IShopWarengruppe()
        {
            groupBox2.Visible = false;
            if (myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe == null)
            {
                String strIShopNr = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.IShop_HisAttri2ShopKategorie_IShopWarengruppe) && m_slistParameter[OptionsEnum.IShop_HisAttri2ShopKategorie_IShopWarengruppe].ContainsKey("ISHOPNR"))
                {
                    strIShopNr = m_slistParameter[OptionsEnum.IShop_HisAttri2ShopKategorie_IShopWarengruppe]["ISHOPNR"];
                }
                myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe = new UC_IShop_HisAttri2ShopKategorie(UC_IShop_HisAttri2ShopKategorie.HISAttributTyp.IShopWarengruppe, strIShopNr);
            }
            myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe.Parent = groupBox2;
            myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
        /// <summary>
        /// Category mapping for the Lieferant attribute, with the same read-once ISHOPNR rule and
        /// reuse.
        /// </summary>
        private void loadTreeNode21_IShop_HisAttri2ShopKategorie_Lieferant()
        {
            groupBox2.Visible = false;
            if (myO_IShop_HisAttri2ShopKategorie_Lieferant == null)
            {
                String strIShopNr = "";
                if (m_slistParameter.ContainsKey(OptionsEnum.IShop_HisAttri2ShopKategorie_Lieferant) && m_slistParameter[OptionsEnum.IShop_HisAttri2ShopKategorie_Lieferant].ContainsKey("ISHOPNR"))
                {
                    strIShopNr = m_slistParameter[OptionsEnum.IShop_HisAttri2ShopKategorie_Lieferant]["ISHOPNR"];
                }
                myO_IShop_HisAttri2ShopKategorie_Lieferant = new UC_IShop_HisAttri2ShopKategorie(UC_IShop_HisAttri2ShopKategorie.HISAttributTyp.Lieferant, strIShopNr);
            }
            myO_IShop_HisAttri2ShopKategorie_Lieferant.Parent = groupBox2;
            myO_IShop_HisAttri2ShopKategorie_Lieferant.Dock = DockStyle.Fill;
            groupBox2.Visible = true;
        }
     
        #endregion



        /// <summary>
        /// Fallback for any leaf without a case of its own. It is disposed at the start of every
        /// selection change, so a new placeholder is built each time. groupBox2 is not hidden
        /// around it.
        /// </summary>
        private void loadTreeNode_Dummy()
        {
            if (myO_Dummy == null)
            {
                myO_Dummy = new UC_Dummy();
            }
            myO_Dummy.Parent = groupBox2;
            myO_Dummy.Dock = DockStyle.Fill;
        }

        /// <summary>
        /// Saves only the Verzeichnisse and SQL panels. AfterSelect disposes both on every
        /// selection change, so at most one of them exists here, and only if it is the panel
        /// currently shown. For example, editing Verzeichnisse, then selecting SQL and pressing OK
        /// saves SQL only. Mapping, definition and shop panels are not asked to save. The form is
        /// then closed and disposed.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (myO_Verzeichnisse != null)
            {
                myO_Verzeichnisse.speichern();
            }
            if (myO_SQL != null)
            {
                myO_SQL.speichern();
            }
            // When the form was shown with ShowDialog, Close only hides it. The following Dispose
            // releases it either way.
            this.Close();
            this.Dispose();
        }

        /// <summary>
        /// Runs on every selection change. Before the new panel is docked into groupBox2, it first
        /// releases the panel that was shown. The Verzeichnisse, SQL, cyvimex mapping and
        /// placeholder panels are disposed and set to null, so their unsaved edits are dropped. The
        /// custom property and shop panels are only detached and keep their state for the next
        /// visit.
        /// </summary>
        private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Panel "Verzeichnisse"
            if (myO_Verzeichnisse != null)
            {
                // These disposals run before any SpeichernCheck below. While a mapping panel is
                // docked, none of these panels is in groupBox2, because only one panel is ever
                // hosted there.
                myO_Verzeichnisse.Dispose();
                myO_Verzeichnisse = null;
            }
            // Panel "SQL"
            if (myO_SQL != null)
            {
                myO_SQL.Dispose();
                myO_SQL = null;
            }

            // Panel "dorraTor_HAttri2Attri_Lieferant"
            if (myO_dorraTor_HAttri2Attri_Lieferant != null)
            {
                // Each cyvimex mapping panel is disposed and its field cleared, so the next visit
                // re-reads its FIRMA value and starts with a new control.
                myO_dorraTor_HAttri2Attri_Lieferant.Dispose();
                myO_dorraTor_HAttri2Attri_Lieferant = null;
            }
            // Panel "dorraTor_HAttri2Attri_Warengruppe"
            if (myO_dorraTor_HAttri2Attri_Warengruppe != null)
            {
                myO_dorraTor_HAttri2Attri_Warengruppe.Dispose();
                myO_dorraTor_HAttri2Attri_Warengruppe = null;
            }
            // Panel "dorraTor_HAttri2Attri_Farbe"
            if (myO_dorraTor_HAttri2Attri_Farbe != null)
            {
                myO_dorraTor_HAttri2Attri_Farbe.Dispose();
                myO_dorraTor_HAttri2Attri_Farbe = null;
            }

            // Panel "dorraTor_HAttri2Attri_Material"
            if (myO_dorraTor_HAttri2Attri_Material != null)
            {
                myO_dorraTor_HAttri2Attri_Material.Dispose();
                myO_dorraTor_HAttri2Attri_Material = null;
            }

            // Panel "dorraTor_HAttri2Attri_Saison"
            if (myO_dorraTor_HAttri2Attri_Saison != null)
            {
                myO_dorraTor_HAttri2Attri_Saison.Dispose();
                myO_dorraTor_HAttri2Attri_Saison = null;
            }

            // Panel "CustProps_DefProps, CustProps_DefColls"
            if (myO_CustProps_DefProps != null)
            {
                // The definition panels are detached unconditionally, without any save check, and
                // kept for reuse.
                myO_CustProps_DefProps.Parent = null;
                // nicht entsorgen
            }
            if (myO_CustProps_DefColls != null)
            {
                myO_CustProps_DefColls.Parent = null;
                // nicht entsorgen
            }

            // Warengruppe
            if (myO_HisAttri2CustProp_Warengruppe != null && myO_HisAttri2CustProp_Warengruppe.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Warengruppe")
            {
                // Only the docked panel is checked (Parent not null), and only when the new
                // selection is a different node. If SpeichernCheck returns Cancel, the selection
                // moves back to this panel's node, which raises AfterSelect again from inside this
                // call. In that nested run the Name test skips this block, so the switch re-docks
                // the same panel. Any other result detaches the panel and keeps it.
                if (myO_HisAttri2CustProp_Warengruppe.SpeichernCheck() == DialogResult.Cancel)
                {
                    // Both Names must match exactly, because the keyed indexer of
                    // TreeNodeCollection returns null for an unknown key.
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Warengruppe"];
                    // Returning skips the switch, so the node the user clicked never loads a
                    // panel. The nested run has already re-docked this one.
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Warengruppe.Parent = null;
                }
            }
            // Artikelart
            if (myO_HisAttri2CustProp_Artikelart != null && myO_HisAttri2CustProp_Artikelart.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Artikelart")
            {
                // Same save check for the Artikelart panel. Cancel moves the selection back to its
                // node and stops this run.
                if (myO_HisAttri2CustProp_Artikelart.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Artikelart"];
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Artikelart.Parent = null;
                }
            }
            // Lieferant
            if (myO_HisAttri2CustProp_Lieferant != null && myO_HisAttri2CustProp_Lieferant.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Lieferant")
            {
                // Same save check for the Lieferant panel, with the same re-selection on Cancel.
                if (myO_HisAttri2CustProp_Lieferant.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Lieferant"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Lieferant.Parent = null;
                }
            }
            // Farbe
            if (myO_HisAttri2CustProp_Farbe != null && myO_HisAttri2CustProp_Farbe.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Farbe")
            {
                // Same save check for the Farbe panel.
                if (myO_HisAttri2CustProp_Farbe.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Farbe"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Farbe.Parent = null;
                }
            }
            // Material
            if (myO_HisAttri2CustProp_Material != null && myO_HisAttri2CustProp_Material.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Material")
            {
                // Same save check for the Material panel.
                if (myO_HisAttri2CustProp_Material.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Material"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Material.Parent = null;
                }
            }
            // Weite
            if (myO_HisAttri2CustProp_Weite != null && myO_HisAttri2CustProp_Weite.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Weite")
            {
                // Same save check for the Weite panel.
                if (myO_HisAttri2CustProp_Weite.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Weite"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Weite.Parent = null;
                }
            }
            // Form
            if (myO_HisAttri2CustProp_Form != null && myO_HisAttri2CustProp_Form.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Form")
            {
                // Same save check for the Form panel.
                if (myO_HisAttri2CustProp_Form.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Form"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Form.Parent = null;
                }
            }
            // Saison
            if (myO_HisAttri2CustProp_Saison != null && myO_HisAttri2CustProp_Saison.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Saison")
            {
                // Same save check for the Saison panel.
                if (myO_HisAttri2CustProp_Saison.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Saison"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Saison.Parent = null;
                }
            }
            // Signal
            if (myO_HisAttri2CustProp_Signal != null && myO_HisAttri2CustProp_Signal.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Signal")
            {
                // Same save check for the Signal panel.
                if (myO_HisAttri2CustProp_Signal.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Signal"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Signal.Parent = null;
                }
            }
            // Preisklasse
            if (myO_HisAttri2CustProp_Preisklasse != null && myO_HisAttri2CustProp_Preisklasse.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Preisklasse")
            {
                // Same save check for the Preisklasse panel.
                if (myO_HisAttri2CustProp_Preisklasse.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Preisklasse"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Preisklasse.Parent = null;
                }
            }
            // Zielgruppe
            if (myO_HisAttri2CustProp_Zielgruppe != null && myO_HisAttri2CustProp_Zielgruppe.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Zielgruppe")
            {
                // Same save check for the Zielgruppe panel.
                if (myO_HisAttri2CustProp_Zielgruppe.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Zielgruppe"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Zielgruppe.Parent = null;
                }
            }
            // Herkunft
            if (myO_HisAttri2CustProp_Herkunft != null && myO_HisAttri2CustProp_Herkunft.Parent != null && treeView1.SelectedNode.Name != "CustProps_HisAttri2CustProp_Herkunft")
            {
                // Same save check for the Herkunft panel. It is the last check that can stop the
                // selection change.
                if (myO_HisAttri2CustProp_Herkunft.SpeichernCheck() == DialogResult.Cancel)
                {
                    treeView1.SelectedNode = treeView1.Nodes["CustProps"].Nodes["CustProps_HisAttri2CustProp_Herkunft"];
                    treeView1.SelectedNode.Checked = true;
                    return;
                }
                else
                {
                    myO_HisAttri2CustProp_Herkunft.Parent = null;
                }
            }



            // iShop_HisGroe2ShopGroe
            if (myO_IShop_HisGroe2ShopGroe != null && myO_IShop_HisGroe2ShopGroe.Parent != null && treeView1.SelectedNode.Name != "iShop_HisGroe2ShopGroe")
            {
                    // Shop panels are detached without any save check and keep their state, like
                    // the definition panels.
                    myO_IShop_HisGroe2ShopGroe.Parent = null;
            }
            // iShop_HisAttri2ShopKategorie_IShopWarengruppe
            if (myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe != null && myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe.Parent != null && treeView1.SelectedNode.Name != "iShop_HisAttri2ShopKategorie_IShopWarengruppe")
            {
                    myO_IShop_HisAttri2ShopKategorie_IShopWarengruppe.Parent = null;
            }
            // iShop_HisAttri2ShopKategorie_Lieferant
            if (myO_IShop_HisAttri2ShopKategorie_Lieferant != null && myO_IShop_HisAttri2ShopKategorie_Lieferant.Parent != null && treeView1.SelectedNode.Name != "iShop_HisAttri2ShopKategorie_Lieferant")
            {
                    myO_IShop_HisAttri2ShopKategorie_Lieferant.Parent = null;
            }

            // The placeholder is disposed on every run that gets this far, so one exists only
            // while it is the panel shown.
            if (myO_Dummy != null)
            {
                myO_Dummy.Dispose();
                myO_Dummy = null;
            }

            // Only leaves load a panel. Parent nodes fall to the else branch and leave groupBox2
            // empty, because every earlier panel was disposed or detached above. Any leaf Name
            // without a case, such as Kreditkarten, loads the placeholder.
            if (treeView1.SelectedNode.Nodes.Count == 0)
            {
                switch (treeView1.SelectedNode.Name)
                {
                    case "Verzeichnisse":
                        loadTreeNode1_Verzeichnisse();
                        break;
                    case "SQL":
                        loadTreeNode2_SQL();
                        break;
                    // start dorraTor
                    case "dorraTor_HAttri2Attri_Lieferant":
                        loadTreeNode19_dorraTor_HAttri2Attri_Lieferant();
                        break;
                    case "dorraTor_HAttri2Attri_Warengruppe":
                        loadTreeNode19_dorraTor_HAttri2Attri_Warengruppe();
                        break;
                    case "dorraTor_HAttri2Attri_Farbe":
                        loadTreeNode19_dorraTor_HAttri2Attri_Farbe();
                        break;
                    case "dorraTor_HAttri2Attri_Material":
                        loadTreeNode19_dorraTor_HAttri2Attri_Material();
                        break;
                    case "dorraTor_HAttri2Attri_Saison":
                        loadTreeNode19_dorraTor_HAttri2Attri_Saison();
                        break;
                    // start CustProps
                    case "CustProps_DefProps":
                        loadTreeNode20_CustProps_DefProps();
                        break;
                    case "CustProps_DefColls":
                        loadTreeNode20_CustProps_DefColls();
                        break;
                    case "CustProps_HisAttri2CustProp_Warengruppe":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Warengruppe();
                        break;
                    case "CustProps_HisAttri2CustProp_Artikelart":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Artikelart();
                        break;
                    case "CustProps_HisAttri2CustProp_Lieferant":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Lieferant();
                        break;
                    case "CustProps_HisAttri2CustProp_Farbe":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Farbe();
                        break;
                    case "CustProps_HisAttri2CustProp_Material":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Material();
                        break;
                    case "CustProps_HisAttri2CustProp_Weite":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Weite();
                        break;
                    case "CustProps_HisAttri2CustProp_Form":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Form();
                        break;
                    case "CustProps_HisAttri2CustProp_Saison":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Saison();
                        break;
                    case "CustProps_HisAttri2CustProp_Signal":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Signal();
                        break;
                    case "CustProps_HisAttri2CustProp_Preisklasse":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Preisklasse();
                        break;
                    case "CustProps_HisAttri2CustProp_Zielgruppe":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Zielgruppe();
                        break;
                    case "CustProps_HisAttri2CustProp_Herkunft":
                        loadTreeNode20_CustProps_HisAttri2CustProp_Herkunft();
                        break;
                    // start IShop
                    case "iShop_HisGroe2ShopGroe":
                        loadTreeNode21_IShop_HisGroe2ShopGroe();
                        break;
                    case "iShop_HisAttri2ShopKategorie_IShopWarengruppe":
                        loadTreeNode21_IShop_HisAttri2ShopKategorie_IShopWarengruppe();
                        break;
                    case "iShop_HisAttri2ShopKategorie_Lieferant":
                        loadTreeNode21_IShop_HisAttri2ShopKategorie_Lieferant();
                        break;
                    // Dummy
                    default:
                        loadTreeNode_Dummy();
                        break;
                }
                // Repaints the host once the new panel is docked.
                groupBox2.Refresh();
            }
            else
            {
                // Ausklappen oder Einklappen bei Booblevel 
                if (treeView1.SelectedNode.IsExpanded)
                {
                    // Parent nodes toggle: an expanded node collapses and a collapsed one expands.
                    treeView1.SelectedNode.Collapse();
                }
                else
                {
                    treeView1.SelectedNode.Expand();
                    // A parent with exactly one child passes the selection on to it, which raises
                    // AfterSelect again and loads that child's panel. Example: opening the form
                    // with only OptionsEnum.IShop_HisGroe2ShopGroe gives the iShop root a single
                    // child, so selecting the root expands it and opens the size mapping.
                    if (treeView1.SelectedNode.Nodes.Count == 1)
                    {
                        treeView1.SelectedNode = treeView1.SelectedNode.Nodes[0];
                    }
                }
            }
        }

        /// <summary>
        /// Closes without saving any panel. The button also has DialogResult.Cancel and is the
        /// form's CancelButton, so Escape triggers it too.
        /// </summary>
        private void btnAbbruch_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Standard designer disposal. components is null in this form, so only base.Dispose runs,
        /// and panels still docked in groupBox2 are disposed with the form's child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out the window. groupBox2 is added first, then groupBox1 and panel1, and WinForms
        /// docks controls in reverse order of addition. So panel1 takes the bottom 42 pixels,
        /// groupBox1 the left 240, and groupBox2 fills the rest: 1008 − 240 = 768 wide and 689 − 42
        /// = 647 high. AcceptButton makes Enter trigger btnOK, and the window opens maximized.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnAbbruch = new HISForm.AI_Button();
            this.treeView1 = new System.Windows.Forms.TreeView();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnOK = new HISForm.AI_Button();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.groupBox1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnAbbruch
            // 
            this.btnAbbruch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnAbbruch.Location = new System.Drawing.Point(8, 8);
            this.btnAbbruch.Name = "btnAbbruch";
            this.btnAbbruch.Size = new System.Drawing.Size(75, 23);
            this.btnAbbruch.TabIndex = 2;
            this.btnAbbruch.Text = "Abbrechen|32,1,100036";
            this.btnAbbruch.Click += new System.EventHandler(this.btnAbbruch_Click);
            // 
            // treeView1
            // 
            this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeView1.Location = new System.Drawing.Point(3, 16);
            this.treeView1.Name = "treeView1";
            this.treeView1.Size = new System.Drawing.Size(234, 628);
            this.treeView1.TabIndex = 4;
            this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.treeView1);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Left;
            this.groupBox1.Location = new System.Drawing.Point(0, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(240, 647);
            this.groupBox1.TabIndex = 5;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Einstellungen";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnOK);
            this.panel1.Controls.Add(this.btnAbbruch);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(0, 647);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(1008, 42);
            this.panel1.TabIndex = 6;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(917, 8);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK|32,1,100035";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // groupBox2
            // 
            this.groupBox2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox2.Location = new System.Drawing.Point(240, 0);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(768, 647);
            this.groupBox2.TabIndex = 7;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Bearbeiten";
            // 
            // frmEinstellungen
            // 
            this.AcceptButton = this.btnOK;
            this.AITranslateAllControls = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnAbbruch;
            this.ClientSize = new System.Drawing.Size(1008, 689);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.panel1);
            this.Name = "frmEinstellungen";
            this.Text = "HIS - Einstellungen";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.groupBox1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
