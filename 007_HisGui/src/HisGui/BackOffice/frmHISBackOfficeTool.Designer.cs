namespace HisGui.BackOffice
{
    partial class frmHISBackOfficeTool
    {
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand1 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn1 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ID");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn2 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Nummer");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn3 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("BelegPos");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn4 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("IArtNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn5 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groessenindex");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn6 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Menge");
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn7 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Kasse");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn8 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Datum");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn9 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Zeit");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn10 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Filiale");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn11 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ArtikelNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn12 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse");
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn13 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FehlerNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn14 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FehlerText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn15 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzahlBuchungen");
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn16 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Gebucht");
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn17 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Ruecknahme");
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn18 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Reklamation");
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn19 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Preis");
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn20 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PreisSoll");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn21 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PreisAktiv");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn22 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PersNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn23 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PersName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn24 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("KundNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn25 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("KundName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn26 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LiefNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn27 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LiefName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn28 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AlternativFiliale1");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn29 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AlternativFiliale2");
            Infragistics.Win.Appearance appearance10 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance11 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance12 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance13 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance14 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance15 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance16 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance17 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance18 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance19 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance20 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn1 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ID");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn2 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Nummer");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn3 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("BelegPos");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn4 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("IArtNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn5 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groessenindex");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn6 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Menge");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn7 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Kasse");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn8 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Datum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn9 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Zeit");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn10 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Filiale");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn11 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ArtikelNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn12 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn13 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FehlerNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn14 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FehlerText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn15 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzahlBuchungen");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn16 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Gebucht");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn17 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Ruecknahme");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn18 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Reklamation");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn19 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Preis");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn20 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PreisSoll");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn21 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PreisAktiv");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn22 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PersNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn23 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PersName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn24 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("KundNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn25 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("KundName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn26 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("LiefNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn27 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("LiefName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn28 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AlternativFiliale1");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn29 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AlternativFiliale2");
            Infragistics.Win.Appearance appearance21 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand2 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn30 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ID");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn31 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Nummer");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn32 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("IArtNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn33 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groessenindex");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn34 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Menge");
            Infragistics.Win.Appearance appearance22 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn35 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Kasse");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn36 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Datum");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn37 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Filiale");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn38 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ArtikelNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn39 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse");
            Infragistics.Win.Appearance appearance23 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn40 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FehlerNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn41 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FehlerText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn42 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzahlBuchungen");
            Infragistics.Win.Appearance appearance24 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn43 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Gebucht");
            Infragistics.Win.Appearance appearance25 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn44 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Zeit");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn45 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PersNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn46 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PersName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn47 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LiefName");
            Infragistics.Win.Appearance appearance26 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance27 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance28 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance29 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance30 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance31 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance32 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance33 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance34 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance35 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance36 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn30 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ID");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn31 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Nummer");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn32 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("IArtNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn33 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groessenindex");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn34 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Menge");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn35 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Kasse");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn36 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Datum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn37 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Filiale");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn38 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ArtikelNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn39 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn40 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FehlerNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn41 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FehlerText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn42 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzahlBuchungen");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn43 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Gebucht");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn44 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Zeit");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn45 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PersNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn46 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PersName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn47 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("LiefName");
            Infragistics.Win.Appearance appearance37 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand3 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn48 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ID");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn49 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Nummer");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn50 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("IartNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn51 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groessenindex");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn52 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Menge");
            Infragistics.Win.Appearance appearance38 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn53 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Kasse");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn54 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Datum");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn55 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("VonFiliale");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn56 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnFiliale");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn57 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Art");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn58 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("ArtikelNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn59 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Groesse");
            Infragistics.Win.Appearance appearance39 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn60 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FehlerNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn61 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("FehlerText");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn62 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("AnzahlBuchungen");
            Infragistics.Win.Appearance appearance40 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn63 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Gebucht");
            Infragistics.Win.Appearance appearance41 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn64 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Zeit");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn65 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PersNr");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn66 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("PersName");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn67 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("LiefName");
            Infragistics.Win.Appearance appearance42 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance43 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance44 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance45 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance46 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance47 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance48 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance49 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance50 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance51 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance52 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn48 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ID");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn49 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Nummer");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn50 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("IartNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn51 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groessenindex");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn52 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Menge");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn53 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Kasse");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn54 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Datum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn55 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("VonFiliale");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn56 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnFiliale");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn57 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Art");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn58 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("ArtikelNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn59 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Groesse");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn60 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FehlerNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn61 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("FehlerText");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn62 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("AnzahlBuchungen");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn63 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Gebucht");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn64 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Zeit");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn65 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PersNr");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn66 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("PersName");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn67 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("LiefName");
            Infragistics.Win.Appearance appearance53 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand4 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn68 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Datum", -1, null, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, false);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn69 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Typ");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn70 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Dateiname");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn71 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Pfad");
            Infragistics.Win.Appearance appearance54 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance55 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance56 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance57 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance58 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance59 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance60 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance61 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance62 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance63 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance64 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn68 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Datum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn69 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Typ");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn70 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Dateiname");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn71 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Pfad");
            Infragistics.Win.Appearance appearance65 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand5 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn72 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Datum", -1, null, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, false);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn73 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Typ");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn74 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Dateiname");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn75 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Pfad");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn76 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("TypNr");
            Infragistics.Win.Appearance appearance66 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance67 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance68 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance69 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance70 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance71 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance72 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance73 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance74 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance75 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance76 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn72 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Datum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn73 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Typ");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn74 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Dateiname");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn75 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Pfad");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn76 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("TypNr");
            Infragistics.Win.Appearance appearance77 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinGrid.UltraGridBand ultraGridBand6 = new Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn77 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Datum", -1, null, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, false);
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn78 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Typ");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn79 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Dateiname");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn80 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("Pfad");
            Infragistics.Win.UltraWinGrid.UltraGridColumn ultraGridColumn81 = new Infragistics.Win.UltraWinGrid.UltraGridColumn("TypNr");
            Infragistics.Win.Appearance appearance78 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance79 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance80 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance81 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance82 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance83 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance84 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance85 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance86 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance87 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance88 = new Infragistics.Win.Appearance();
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn77 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Datum");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn78 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Typ");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn79 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Dateiname");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn80 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("Pfad");
            Infragistics.Win.UltraWinDataSource.UltraDataColumn ultraDataColumn81 = new Infragistics.Win.UltraWinDataSource.UltraDataColumn("TypNr");
            this.TabControl1 = new System.Windows.Forms.TabControl();
            this.tabVerkauf = new System.Windows.Forms.TabPage();
            this.btnDruckeVKListe = new HISForm.AI_Button();
            this.btnDruckeVKAnsicht = new HISForm.AI_Button();
            this.btnArtikelVK = new HISForm.AI_Button();
            this.btnBearbeiteVK = new HISForm.AI_Button();
            this.btnLoescheVK_Auswahl = new HISForm.AI_Button();
            this.btnBucheVK_Auswahl = new HISForm.AI_Button();
            this.btnBucheVK_Alle = new HISForm.AI_Button();
            this.ugVK = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.m_udsVK = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.tabWareneingang = new System.Windows.Forms.TabPage();
            this.btnArtikelWE = new HISForm.AI_Button();
            this.btnBearbeiteWE = new HISForm.AI_Button();
            this.btnLoescheWE_Auswahl = new HISForm.AI_Button();
            this.btnBucheWE_Auswahl = new HISForm.AI_Button();
            this.btnBucheWE_Alle = new HISForm.AI_Button();
            this.ugWE = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.m_udsWE = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.tabWarenverschiebung = new System.Windows.Forms.TabPage();
            this.btnArtikelWV = new HISForm.AI_Button();
            this.btnDruckeLieferscheineAuswahl = new HISForm.AI_Button();
            this.btnDruckeLieferscheine = new HISForm.AI_Button();
            this.btnBearbeiteWV = new HISForm.AI_Button();
            this.btnLoescheWV_Auswahl = new HISForm.AI_Button();
            this.btnBucheWV_Auswahl = new HISForm.AI_Button();
            this.btnBucheWV_Alle = new HISForm.AI_Button();
            this.ugWV = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.m_udsWV = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.tabDokumente = new System.Windows.Forms.TabPage();
            this.btnOeffneDokument_Auswahl = new HISForm.AI_Button();
            this.btnDruckeDokumente_Auswahl = new HISForm.AI_Button();
            this.btnErledigeDokumente_Auswahl = new HISForm.AI_Button();
            this.wbDokument = new System.Windows.Forms.WebBrowser();
            this.ugDokumente = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.m_udsDokumente = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.tabProtokolle = new System.Windows.Forms.TabPage();
            this.btnProtokollGeheZuDatum = new HISForm.AI_Button();
            this.btnProtokollGeheZuEnde = new HISForm.AI_Button();
            this.btnProtokollGeheZuAnfang = new HISForm.AI_Button();
            this.btnErledigeProtokolle_Auswahl = new HISForm.AI_Button();
            this.btnProtokollWeitersuchen = new HISForm.AI_Button();
            this.btnProtokollSucheText = new HISForm.AI_Button();
            this.btnDruckeProtokolle_Auswahl = new HISForm.AI_Button();
            this.txtProtokoll = new System.Windows.Forms.TextBox();
            this.ugProtokolle = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.m_udsProtokolle = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.tabProtokolleKassen = new System.Windows.Forms.TabPage();
            this.btnErledigeProtokolleKassen_Auswahl = new HISForm.AI_Button();
            this.btnDruckeProtokolleKassen_Auswahl = new HISForm.AI_Button();
            this.txtProtokollKassen = new System.Windows.Forms.TextBox();
            this.ugProtokolleKassen = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.m_udsProtokolleKassen = new Infragistics.Win.UltraWinDataSource.UltraDataSource(this.components);
            this.chkStatusGebucht = new HISForm.AI_CheckBox();
            this.chkStatusUngebucht = new HISForm.AI_CheckBox();
            this.aI_Label1 = new HISForm.AI_Label();
            this.dtpImportDatumZeit_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpImportDatum_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpImportDatumZeit_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpImportDatum_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpBuchungDatumZeit_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpBuchungDatum_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpBuchungDatumZeit_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpBuchungDatum_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatumZeit_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatum_Bis = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatumZeit_Von = new System.Windows.Forms.DateTimePicker();
            this.dtpVorgangDatum_Von = new System.Windows.Forms.DateTimePicker();
            this.chkImportDatum = new HISForm.AI_CheckBox();
            this.chkBuchungDatum = new HISForm.AI_CheckBox();
            this.chkVorgangDatum = new HISForm.AI_CheckBox();
            this.lblBuchungDatum_Bis = new HISForm.AI_Label();
            this.lblImportDatum_Bis = new HISForm.AI_Label();
            this.lblVorgangDatum_Bis = new HISForm.AI_Label();
            this.lblBuchungDatum_Von = new HISForm.AI_Label();
            this.lblImportDatum_Von = new HISForm.AI_Label();
            this.lblVorgangDatum_Von = new HISForm.AI_Label();
            this.btnFilterAendern = new HISForm.AI_Button();
            this.txtFilialauswahl = new System.Windows.Forms.TextBox();
            this.btnFilialauswahl = new System.Windows.Forms.Button();
            this.chkFilialauswahl = new HISForm.AI_CheckBox();
            this.btnEnde = new HISForm.AI_Button();
            this.btnMDEImportBuchung = new HISForm.AI_Button();
            this.btnMDEImport = new HISForm.AI_Button();
            this.aI_MainMenu1 = new HISForm.AI_MainMenu();
            this.mnuDatei = new System.Windows.Forms.MenuItem();
            this.mnuDatei_Beenden = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.TabControl1.SuspendLayout();
            this.tabVerkauf.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugVK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsVK)).BeginInit();
            this.tabWareneingang.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugWE)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsWE)).BeginInit();
            this.tabWarenverschiebung.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugWV)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsWV)).BeginInit();
            this.tabDokumente.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugDokumente)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsDokumente)).BeginInit();
            this.tabProtokolle.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugProtokolle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsProtokolle)).BeginInit();
            this.tabProtokolleKassen.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugProtokolleKassen)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsProtokolleKassen)).BeginInit();
            this.SuspendLayout();
            // 
            // TabControl1
            // 
            this.TabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.TabControl1.Controls.Add(this.tabVerkauf);
            this.TabControl1.Controls.Add(this.tabWareneingang);
            this.TabControl1.Controls.Add(this.tabWarenverschiebung);
            this.TabControl1.Controls.Add(this.tabDokumente);
            this.TabControl1.Controls.Add(this.tabProtokolle);
            this.TabControl1.Controls.Add(this.tabProtokolleKassen);
            this.TabControl1.Location = new System.Drawing.Point(12, 91);
            this.TabControl1.Name = "TabControl1";
            this.TabControl1.SelectedIndex = 0;
            this.TabControl1.Size = new System.Drawing.Size(988, 564);
            this.TabControl1.TabIndex = 0;
            // 
            // tabVerkauf
            // 
            this.tabVerkauf.Controls.Add(this.btnDruckeVKListe);
            this.tabVerkauf.Controls.Add(this.btnDruckeVKAnsicht);
            this.tabVerkauf.Controls.Add(this.btnArtikelVK);
            this.tabVerkauf.Controls.Add(this.btnBearbeiteVK);
            this.tabVerkauf.Controls.Add(this.btnLoescheVK_Auswahl);
            this.tabVerkauf.Controls.Add(this.btnBucheVK_Auswahl);
            this.tabVerkauf.Controls.Add(this.btnBucheVK_Alle);
            this.tabVerkauf.Controls.Add(this.ugVK);
            this.tabVerkauf.Location = new System.Drawing.Point(4, 22);
            this.tabVerkauf.Name = "tabVerkauf";
            this.tabVerkauf.Padding = new System.Windows.Forms.Padding(3);
            this.tabVerkauf.Size = new System.Drawing.Size(980, 538);
            this.tabVerkauf.TabIndex = 0;
            this.tabVerkauf.Text = "Verkauf/Rücknahme|117, 7, 2";
            this.tabVerkauf.UseVisualStyleBackColor = true;
            // 
            // btnDruckeVKListe
            // 
            this.btnDruckeVKListe.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDruckeVKListe.Location = new System.Drawing.Point(567, 508);
            this.btnDruckeVKListe.Name = "btnDruckeVKListe";
            this.btnDruckeVKListe.Size = new System.Drawing.Size(120, 23);
            this.btnDruckeVKListe.TabIndex = 9;
            this.btnDruckeVKListe.Text = "Liste drucken|117, 7, 61";
            this.btnDruckeVKListe.Click += new System.EventHandler(this.btnDruckeVKListe_Click);
            // 
            // btnDruckeVKAnsicht
            // 
            this.btnDruckeVKAnsicht.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDruckeVKAnsicht.Location = new System.Drawing.Point(419, 508);
            this.btnDruckeVKAnsicht.Name = "btnDruckeVKAnsicht";
            this.btnDruckeVKAnsicht.Size = new System.Drawing.Size(120, 23);
            this.btnDruckeVKAnsicht.TabIndex = 8;
            this.btnDruckeVKAnsicht.Text = "Ansicht drucken|117, 7, 60";
            this.btnDruckeVKAnsicht.Click += new System.EventHandler(this.btnDruckeVKAnsicht_Click);
            // 
            // btnArtikelVK
            // 
            this.btnArtikelVK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnArtikelVK.Location = new System.Drawing.Point(8, 508);
            this.btnArtikelVK.Name = "btnArtikelVK";
            this.btnArtikelVK.Size = new System.Drawing.Size(120, 23);
            this.btnArtikelVK.TabIndex = 7;
            this.btnArtikelVK.Text = "Artikel aufrufen|117, 7, 48";
            this.btnArtikelVK.Click += new System.EventHandler(this.btnArtikelVK_Click);
            // 
            // btnBearbeiteVK
            // 
            this.btnBearbeiteVK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBearbeiteVK.Location = new System.Drawing.Point(910, 508);
            this.btnBearbeiteVK.Name = "btnBearbeiteVK";
            this.btnBearbeiteVK.Size = new System.Drawing.Size(64, 23);
            this.btnBearbeiteVK.TabIndex = 6;
            this.btnBearbeiteVK.Text = "Bearbeiten ...|117, 7, 33";
            this.btnBearbeiteVK.Visible = false;
            this.btnBearbeiteVK.Click += new System.EventHandler(this.btnBearbeiteVK_Click);
            // 
            // btnLoescheVK_Auswahl
            // 
            this.btnLoescheVK_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnLoescheVK_Auswahl.Location = new System.Drawing.Point(784, 508);
            this.btnLoescheVK_Auswahl.Name = "btnLoescheVK_Auswahl";
            this.btnLoescheVK_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnLoescheVK_Auswahl.TabIndex = 5;
            this.btnLoescheVK_Auswahl.Text = "Auswahl löschen|117, 7, 32";
            this.btnLoescheVK_Auswahl.Visible = false;
            this.btnLoescheVK_Auswahl.Click += new System.EventHandler(this.btnLoescheVK_Auswahl_Click);
            // 
            // btnBucheVK_Auswahl
            // 
            this.btnBucheVK_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBucheVK_Auswahl.Location = new System.Drawing.Point(264, 508);
            this.btnBucheVK_Auswahl.Name = "btnBucheVK_Auswahl";
            this.btnBucheVK_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnBucheVK_Auswahl.TabIndex = 4;
            this.btnBucheVK_Auswahl.Text = "Auswahl buchen|117, 7, 31";
            this.btnBucheVK_Auswahl.Click += new System.EventHandler(this.btnBucheVK_Auswahl_Click);
            // 
            // btnBucheVK_Alle
            // 
            this.btnBucheVK_Alle.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBucheVK_Alle.Location = new System.Drawing.Point(136, 508);
            this.btnBucheVK_Alle.Name = "btnBucheVK_Alle";
            this.btnBucheVK_Alle.Size = new System.Drawing.Size(120, 23);
            this.btnBucheVK_Alle.TabIndex = 3;
            this.btnBucheVK_Alle.Text = "Alle buchen|117, 7, 30";
            this.btnBucheVK_Alle.Click += new System.EventHandler(this.btnBucheVK_Alle_Click);
            // 
            // ugVK
            // 
            this.ugVK.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ugVK.DataSource = this.m_udsVK;
            appearance1.BackColor = System.Drawing.SystemColors.Window;
            appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugVK.DisplayLayout.Appearance = appearance1;
            ultraGridColumn1.Header.VisiblePosition = 0;
            ultraGridColumn1.Hidden = true;
            ultraGridColumn2.Header.VisiblePosition = 3;
            ultraGridColumn2.MinWidth = 60;
            ultraGridColumn2.Width = 60;
            ultraGridColumn3.Header.VisiblePosition = 26;
            ultraGridColumn3.Hidden = true;
            ultraGridColumn4.Header.VisiblePosition = 4;
            ultraGridColumn4.Hidden = true;
            ultraGridColumn5.Header.VisiblePosition = 5;
            ultraGridColumn5.Hidden = true;
            appearance2.TextHAlignAsString = "Center";
            ultraGridColumn6.CellAppearance = appearance2;
            ultraGridColumn6.Header.VisiblePosition = 10;
            ultraGridColumn6.MinWidth = 40;
            ultraGridColumn6.Width = 40;
            ultraGridColumn7.Header.VisiblePosition = 2;
            ultraGridColumn7.MinWidth = 36;
            ultraGridColumn7.Width = 36;
            ultraGridColumn8.Header.VisiblePosition = 6;
            ultraGridColumn8.MinWidth = 80;
            ultraGridColumn8.Width = 80;
            ultraGridColumn9.Header.VisiblePosition = 7;
            ultraGridColumn9.MinWidth = 40;
            ultraGridColumn9.Width = 40;
            ultraGridColumn10.Header.VisiblePosition = 1;
            ultraGridColumn10.MinWidth = 36;
            ultraGridColumn10.Width = 36;
            ultraGridColumn11.Header.VisiblePosition = 8;
            ultraGridColumn11.MinWidth = 100;
            appearance3.TextHAlignAsString = "Center";
            ultraGridColumn12.CellAppearance = appearance3;
            ultraGridColumn12.Header.VisiblePosition = 9;
            ultraGridColumn12.MinWidth = 50;
            ultraGridColumn12.Width = 50;
            ultraGridColumn13.Header.VisiblePosition = 12;
            ultraGridColumn13.Hidden = true;
            ultraGridColumn14.Header.VisiblePosition = 19;
            ultraGridColumn14.MinWidth = 200;
            ultraGridColumn14.Width = 200;
            appearance4.TextHAlignAsString = "Center";
            ultraGridColumn15.CellAppearance = appearance4;
            ultraGridColumn15.Header.VisiblePosition = 20;
            ultraGridColumn15.MinWidth = 36;
            ultraGridColumn15.Width = 36;
            appearance5.TextHAlignAsString = "Center";
            ultraGridColumn16.CellAppearance = appearance5;
            ultraGridColumn16.Header.VisiblePosition = 21;
            ultraGridColumn16.MinWidth = 40;
            ultraGridColumn16.Width = 40;
            appearance6.TextHAlignAsString = "Center";
            ultraGridColumn17.CellAppearance = appearance6;
            ultraGridColumn17.Header.VisiblePosition = 13;
            ultraGridColumn17.MinWidth = 40;
            ultraGridColumn17.Width = 40;
            appearance7.TextHAlignAsString = "Center";
            ultraGridColumn18.CellAppearance = appearance7;
            ultraGridColumn18.Header.VisiblePosition = 14;
            ultraGridColumn18.MinWidth = 40;
            ultraGridColumn18.Width = 40;
            appearance8.TextHAlignAsString = "Right";
            ultraGridColumn19.CellAppearance = appearance8;
            appearance9.TextHAlignAsString = "Right";
            ultraGridColumn19.Header.Appearance = appearance9;
            ultraGridColumn19.Header.VisiblePosition = 11;
            ultraGridColumn19.MinWidth = 60;
            ultraGridColumn19.Width = 60;
            ultraGridColumn20.Header.VisiblePosition = 25;
            ultraGridColumn20.Hidden = true;
            ultraGridColumn21.Header.VisiblePosition = 24;
            ultraGridColumn21.Hidden = true;
            ultraGridColumn22.Header.VisiblePosition = 15;
            ultraGridColumn22.MinWidth = 60;
            ultraGridColumn22.Width = 60;
            ultraGridColumn23.Header.VisiblePosition = 16;
            ultraGridColumn23.MinWidth = 100;
            ultraGridColumn23.Width = 100;
            ultraGridColumn24.Header.VisiblePosition = 17;
            ultraGridColumn24.MinWidth = 60;
            ultraGridColumn24.Width = 60;
            ultraGridColumn25.Header.VisiblePosition = 18;
            ultraGridColumn25.MinWidth = 100;
            ultraGridColumn25.Width = 100;
            ultraGridColumn26.Header.VisiblePosition = 23;
            ultraGridColumn26.Hidden = true;
            ultraGridColumn27.Header.VisiblePosition = 22;
            ultraGridColumn27.MinWidth = 100;
            ultraGridColumn27.Width = 100;
            ultraGridColumn28.Header.VisiblePosition = 27;
            ultraGridColumn28.MinWidth = 44;
            ultraGridColumn28.Width = 44;
            ultraGridColumn29.Header.VisiblePosition = 28;
            ultraGridColumn29.MinWidth = 44;
            ultraGridColumn29.Width = 44;
            ultraGridBand1.Columns.AddRange(new object[] {
            ultraGridColumn1,
            ultraGridColumn2,
            ultraGridColumn3,
            ultraGridColumn4,
            ultraGridColumn5,
            ultraGridColumn6,
            ultraGridColumn7,
            ultraGridColumn8,
            ultraGridColumn9,
            ultraGridColumn10,
            ultraGridColumn11,
            ultraGridColumn12,
            ultraGridColumn13,
            ultraGridColumn14,
            ultraGridColumn15,
            ultraGridColumn16,
            ultraGridColumn17,
            ultraGridColumn18,
            ultraGridColumn19,
            ultraGridColumn20,
            ultraGridColumn21,
            ultraGridColumn22,
            ultraGridColumn23,
            ultraGridColumn24,
            ultraGridColumn25,
            ultraGridColumn26,
            ultraGridColumn27,
            ultraGridColumn28,
            ultraGridColumn29});
            this.ugVK.DisplayLayout.BandsSerializer.Add(ultraGridBand1);
            this.ugVK.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugVK.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance10.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance10.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance10.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance10.BorderColor = System.Drawing.SystemColors.Window;
            this.ugVK.DisplayLayout.GroupByBox.Appearance = appearance10;
            appearance11.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugVK.DisplayLayout.GroupByBox.BandLabelAppearance = appearance11;
            this.ugVK.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance12.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance12.BackColor2 = System.Drawing.SystemColors.Control;
            appearance12.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance12.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugVK.DisplayLayout.GroupByBox.PromptAppearance = appearance12;
            this.ugVK.DisplayLayout.MaxColScrollRegions = 1;
            this.ugVK.DisplayLayout.MaxRowScrollRegions = 1;
            appearance13.BackColor = System.Drawing.SystemColors.Window;
            appearance13.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugVK.DisplayLayout.Override.ActiveCellAppearance = appearance13;
            appearance14.BackColor = System.Drawing.SystemColors.Highlight;
            appearance14.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugVK.DisplayLayout.Override.ActiveRowAppearance = appearance14;
            this.ugVK.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes;
            this.ugVK.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugVK.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugVK.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugVK.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance15.BackColor = System.Drawing.SystemColors.Window;
            this.ugVK.DisplayLayout.Override.CardAreaAppearance = appearance15;
            appearance16.BorderColor = System.Drawing.Color.Silver;
            appearance16.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugVK.DisplayLayout.Override.CellAppearance = appearance16;
            this.ugVK.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugVK.DisplayLayout.Override.CellPadding = 0;
            this.ugVK.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance17.BackColor = System.Drawing.SystemColors.Control;
            appearance17.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance17.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance17.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance17.BorderColor = System.Drawing.SystemColors.Window;
            this.ugVK.DisplayLayout.Override.GroupByRowAppearance = appearance17;
            appearance18.TextHAlignAsString = "Left";
            this.ugVK.DisplayLayout.Override.HeaderAppearance = appearance18;
            this.ugVK.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugVK.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance19.BackColor = System.Drawing.SystemColors.Window;
            appearance19.BorderColor = System.Drawing.Color.Silver;
            this.ugVK.DisplayLayout.Override.RowAppearance = appearance19;
            this.ugVK.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugVK.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            appearance20.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugVK.DisplayLayout.Override.TemplateAddRowAppearance = appearance20;
            this.ugVK.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugVK.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugVK.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugVK.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugVK.Location = new System.Drawing.Point(8, 8);
            this.ugVK.Name = "ugVK";
            this.ugVK.Size = new System.Drawing.Size(968, 494);
            this.ugVK.TabIndex = 2;
            this.ugVK.Text = "ultraGrid1";
            this.ugVK.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.ugVK_InitializeLayout);
            this.ugVK.InitializePrintPreview += new Infragistics.Win.UltraWinGrid.InitializePrintPreviewEventHandler(this.ugVK_InitializePrintPreview);
            // 
            // m_udsVK
            // 
            ultraDataColumn1.DefaultValue = "";
            ultraDataColumn2.DefaultValue = "";
            ultraDataColumn3.DataType = typeof(int);
            ultraDataColumn3.DefaultValue = 0;
            ultraDataColumn4.DefaultValue = "";
            ultraDataColumn5.DataType = typeof(int);
            ultraDataColumn5.DefaultValue = 0;
            ultraDataColumn6.DataType = typeof(int);
            ultraDataColumn6.DefaultValue = 0;
            ultraDataColumn7.DefaultValue = "";
            ultraDataColumn8.DefaultValue = "";
            ultraDataColumn9.DefaultValue = "";
            ultraDataColumn10.DefaultValue = "";
            ultraDataColumn11.DefaultValue = "";
            ultraDataColumn12.DefaultValue = "";
            ultraDataColumn13.DataType = typeof(int);
            ultraDataColumn13.DefaultValue = 0;
            ultraDataColumn14.DefaultValue = "";
            ultraDataColumn15.DataType = typeof(int);
            ultraDataColumn15.DefaultValue = 0;
            ultraDataColumn16.DataType = typeof(bool);
            ultraDataColumn16.DefaultValue = false;
            ultraDataColumn17.DataType = typeof(bool);
            ultraDataColumn17.DefaultValue = false;
            ultraDataColumn18.DataType = typeof(bool);
            ultraDataColumn18.DefaultValue = false;
            ultraDataColumn19.DataType = typeof(double);
            ultraDataColumn19.DefaultValue = 0D;
            ultraDataColumn20.DataType = typeof(double);
            ultraDataColumn20.DefaultValue = 0D;
            ultraDataColumn21.DataType = typeof(double);
            ultraDataColumn21.DefaultValue = 0D;
            ultraDataColumn22.DefaultValue = "";
            ultraDataColumn23.DefaultValue = "";
            ultraDataColumn24.DefaultValue = "";
            ultraDataColumn25.DefaultValue = "";
            ultraDataColumn26.DefaultValue = "";
            ultraDataColumn27.DefaultValue = "";
            ultraDataColumn28.DefaultValue = "";
            ultraDataColumn29.DefaultValue = "";
            this.m_udsVK.Band.Columns.AddRange(new object[] {
            ultraDataColumn1,
            ultraDataColumn2,
            ultraDataColumn3,
            ultraDataColumn4,
            ultraDataColumn5,
            ultraDataColumn6,
            ultraDataColumn7,
            ultraDataColumn8,
            ultraDataColumn9,
            ultraDataColumn10,
            ultraDataColumn11,
            ultraDataColumn12,
            ultraDataColumn13,
            ultraDataColumn14,
            ultraDataColumn15,
            ultraDataColumn16,
            ultraDataColumn17,
            ultraDataColumn18,
            ultraDataColumn19,
            ultraDataColumn20,
            ultraDataColumn21,
            ultraDataColumn22,
            ultraDataColumn23,
            ultraDataColumn24,
            ultraDataColumn25,
            ultraDataColumn26,
            ultraDataColumn27,
            ultraDataColumn28,
            ultraDataColumn29});
            // 
            // tabWareneingang
            // 
            this.tabWareneingang.Controls.Add(this.btnArtikelWE);
            this.tabWareneingang.Controls.Add(this.btnBearbeiteWE);
            this.tabWareneingang.Controls.Add(this.btnLoescheWE_Auswahl);
            this.tabWareneingang.Controls.Add(this.btnBucheWE_Auswahl);
            this.tabWareneingang.Controls.Add(this.btnBucheWE_Alle);
            this.tabWareneingang.Controls.Add(this.ugWE);
            this.tabWareneingang.Location = new System.Drawing.Point(4, 22);
            this.tabWareneingang.Name = "tabWareneingang";
            this.tabWareneingang.Padding = new System.Windows.Forms.Padding(3);
            this.tabWareneingang.Size = new System.Drawing.Size(980, 538);
            this.tabWareneingang.TabIndex = 1;
            this.tabWareneingang.Text = "Wareneingang|117, 7, 3";
            this.tabWareneingang.UseVisualStyleBackColor = true;
            // 
            // btnArtikelWE
            // 
            this.btnArtikelWE.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnArtikelWE.Location = new System.Drawing.Point(8, 508);
            this.btnArtikelWE.Name = "btnArtikelWE";
            this.btnArtikelWE.Size = new System.Drawing.Size(120, 23);
            this.btnArtikelWE.TabIndex = 6;
            this.btnArtikelWE.Text = "Artikel aufrufen|117, 7, 48";
            this.btnArtikelWE.Click += new System.EventHandler(this.btnArtikelWE_Click);
            // 
            // btnBearbeiteWE
            // 
            this.btnBearbeiteWE.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBearbeiteWE.Location = new System.Drawing.Point(910, 508);
            this.btnBearbeiteWE.Name = "btnBearbeiteWE";
            this.btnBearbeiteWE.Size = new System.Drawing.Size(66, 23);
            this.btnBearbeiteWE.TabIndex = 5;
            this.btnBearbeiteWE.Text = "Bearbeiten ...|117, 7, 33";
            this.btnBearbeiteWE.Visible = false;
            this.btnBearbeiteWE.Click += new System.EventHandler(this.btnBearbeiteWE_Click);
            // 
            // btnLoescheWE_Auswahl
            // 
            this.btnLoescheWE_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnLoescheWE_Auswahl.Location = new System.Drawing.Point(784, 508);
            this.btnLoescheWE_Auswahl.Name = "btnLoescheWE_Auswahl";
            this.btnLoescheWE_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnLoescheWE_Auswahl.TabIndex = 4;
            this.btnLoescheWE_Auswahl.Text = "Auswahl löschen|117, 7, 32";
            this.btnLoescheWE_Auswahl.Click += new System.EventHandler(this.btnLoescheWE_Auswahl_Click);
            // 
            // btnBucheWE_Auswahl
            // 
            this.btnBucheWE_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBucheWE_Auswahl.Location = new System.Drawing.Point(264, 508);
            this.btnBucheWE_Auswahl.Name = "btnBucheWE_Auswahl";
            this.btnBucheWE_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnBucheWE_Auswahl.TabIndex = 3;
            this.btnBucheWE_Auswahl.Text = "Auswahl buchen|117, 7, 31";
            this.btnBucheWE_Auswahl.Click += new System.EventHandler(this.btnBucheWE_Auswahl_Click);
            // 
            // btnBucheWE_Alle
            // 
            this.btnBucheWE_Alle.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBucheWE_Alle.Location = new System.Drawing.Point(136, 508);
            this.btnBucheWE_Alle.Name = "btnBucheWE_Alle";
            this.btnBucheWE_Alle.Size = new System.Drawing.Size(120, 23);
            this.btnBucheWE_Alle.TabIndex = 2;
            this.btnBucheWE_Alle.Text = "Alle buchen|117, 7, 30";
            this.btnBucheWE_Alle.Click += new System.EventHandler(this.btnBucheWE_Alle_Click);
            // 
            // ugWE
            // 
            this.ugWE.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ugWE.DataSource = this.m_udsWE;
            appearance21.BackColor = System.Drawing.SystemColors.Window;
            appearance21.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugWE.DisplayLayout.Appearance = appearance21;
            ultraGridColumn30.Header.VisiblePosition = 0;
            ultraGridColumn30.Hidden = true;
            ultraGridColumn31.Header.VisiblePosition = 3;
            ultraGridColumn32.Header.VisiblePosition = 4;
            ultraGridColumn32.Hidden = true;
            ultraGridColumn33.Header.VisiblePosition = 5;
            ultraGridColumn33.Hidden = true;
            appearance22.TextHAlignAsString = "Center";
            ultraGridColumn34.CellAppearance = appearance22;
            ultraGridColumn34.Header.VisiblePosition = 10;
            ultraGridColumn34.Width = 40;
            ultraGridColumn35.Header.VisiblePosition = 2;
            ultraGridColumn35.Width = 40;
            ultraGridColumn36.Header.VisiblePosition = 6;
            ultraGridColumn36.Width = 80;
            ultraGridColumn37.Header.VisiblePosition = 1;
            ultraGridColumn37.Width = 40;
            ultraGridColumn38.Header.VisiblePosition = 8;
            appearance23.TextHAlignAsString = "Center";
            ultraGridColumn39.CellAppearance = appearance23;
            ultraGridColumn39.Header.VisiblePosition = 9;
            ultraGridColumn39.Width = 50;
            ultraGridColumn40.Header.VisiblePosition = 11;
            ultraGridColumn40.Hidden = true;
            ultraGridColumn41.Header.VisiblePosition = 14;
            ultraGridColumn41.Width = 200;
            appearance24.TextHAlignAsString = "Center";
            ultraGridColumn42.CellAppearance = appearance24;
            ultraGridColumn42.Header.VisiblePosition = 15;
            ultraGridColumn42.Width = 40;
            appearance25.TextHAlignAsString = "Center";
            ultraGridColumn43.CellAppearance = appearance25;
            ultraGridColumn43.Header.VisiblePosition = 16;
            ultraGridColumn43.Width = 40;
            ultraGridColumn44.Header.VisiblePosition = 7;
            ultraGridColumn44.MinWidth = 60;
            ultraGridColumn44.Width = 60;
            ultraGridColumn45.Header.VisiblePosition = 12;
            ultraGridColumn46.Header.VisiblePosition = 13;
            ultraGridColumn47.Header.VisiblePosition = 17;
            ultraGridBand2.Columns.AddRange(new object[] {
            ultraGridColumn30,
            ultraGridColumn31,
            ultraGridColumn32,
            ultraGridColumn33,
            ultraGridColumn34,
            ultraGridColumn35,
            ultraGridColumn36,
            ultraGridColumn37,
            ultraGridColumn38,
            ultraGridColumn39,
            ultraGridColumn40,
            ultraGridColumn41,
            ultraGridColumn42,
            ultraGridColumn43,
            ultraGridColumn44,
            ultraGridColumn45,
            ultraGridColumn46,
            ultraGridColumn47});
            this.ugWE.DisplayLayout.BandsSerializer.Add(ultraGridBand2);
            this.ugWE.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugWE.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance26.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance26.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance26.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance26.BorderColor = System.Drawing.SystemColors.Window;
            this.ugWE.DisplayLayout.GroupByBox.Appearance = appearance26;
            appearance27.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugWE.DisplayLayout.GroupByBox.BandLabelAppearance = appearance27;
            this.ugWE.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance28.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance28.BackColor2 = System.Drawing.SystemColors.Control;
            appearance28.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance28.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugWE.DisplayLayout.GroupByBox.PromptAppearance = appearance28;
            this.ugWE.DisplayLayout.MaxColScrollRegions = 1;
            this.ugWE.DisplayLayout.MaxRowScrollRegions = 1;
            appearance29.BackColor = System.Drawing.SystemColors.Window;
            appearance29.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugWE.DisplayLayout.Override.ActiveCellAppearance = appearance29;
            appearance30.BackColor = System.Drawing.SystemColors.Highlight;
            appearance30.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugWE.DisplayLayout.Override.ActiveRowAppearance = appearance30;
            this.ugWE.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes;
            this.ugWE.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugWE.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugWE.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugWE.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance31.BackColor = System.Drawing.SystemColors.Window;
            this.ugWE.DisplayLayout.Override.CardAreaAppearance = appearance31;
            appearance32.BorderColor = System.Drawing.Color.Silver;
            appearance32.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugWE.DisplayLayout.Override.CellAppearance = appearance32;
            this.ugWE.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugWE.DisplayLayout.Override.CellPadding = 0;
            this.ugWE.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance33.BackColor = System.Drawing.SystemColors.Control;
            appearance33.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance33.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance33.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance33.BorderColor = System.Drawing.SystemColors.Window;
            this.ugWE.DisplayLayout.Override.GroupByRowAppearance = appearance33;
            appearance34.TextHAlignAsString = "Left";
            this.ugWE.DisplayLayout.Override.HeaderAppearance = appearance34;
            this.ugWE.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugWE.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance35.BackColor = System.Drawing.SystemColors.Window;
            appearance35.BorderColor = System.Drawing.Color.Silver;
            this.ugWE.DisplayLayout.Override.RowAppearance = appearance35;
            this.ugWE.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugWE.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            appearance36.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugWE.DisplayLayout.Override.TemplateAddRowAppearance = appearance36;
            this.ugWE.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugWE.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugWE.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugWE.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugWE.Location = new System.Drawing.Point(8, 8);
            this.ugWE.Name = "ugWE";
            this.ugWE.Size = new System.Drawing.Size(968, 494);
            this.ugWE.TabIndex = 1;
            this.ugWE.Text = "ultraGrid1";
            this.ugWE.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.ugWE_InitializeLayout);
            // 
            // m_udsWE
            // 
            ultraDataColumn30.DefaultValue = "";
            ultraDataColumn31.DefaultValue = "";
            ultraDataColumn32.DefaultValue = "";
            ultraDataColumn33.DataType = typeof(int);
            ultraDataColumn33.DefaultValue = 0;
            ultraDataColumn34.DataType = typeof(int);
            ultraDataColumn34.DefaultValue = 0;
            ultraDataColumn35.DefaultValue = "";
            ultraDataColumn36.DefaultValue = "";
            ultraDataColumn37.DefaultValue = "";
            ultraDataColumn38.DefaultValue = "";
            ultraDataColumn39.DefaultValue = "";
            ultraDataColumn40.DataType = typeof(int);
            ultraDataColumn40.DefaultValue = 0;
            ultraDataColumn41.DefaultValue = "";
            ultraDataColumn42.DataType = typeof(int);
            ultraDataColumn42.DefaultValue = 0;
            ultraDataColumn43.DataType = typeof(bool);
            ultraDataColumn43.DefaultValue = false;
            ultraDataColumn44.DefaultValue = "";
            ultraDataColumn45.DefaultValue = "";
            ultraDataColumn46.DefaultValue = "";
            ultraDataColumn47.DefaultValue = "";
            this.m_udsWE.Band.Columns.AddRange(new object[] {
            ultraDataColumn30,
            ultraDataColumn31,
            ultraDataColumn32,
            ultraDataColumn33,
            ultraDataColumn34,
            ultraDataColumn35,
            ultraDataColumn36,
            ultraDataColumn37,
            ultraDataColumn38,
            ultraDataColumn39,
            ultraDataColumn40,
            ultraDataColumn41,
            ultraDataColumn42,
            ultraDataColumn43,
            ultraDataColumn44,
            ultraDataColumn45,
            ultraDataColumn46,
            ultraDataColumn47});
            // 
            // tabWarenverschiebung
            // 
            this.tabWarenverschiebung.Controls.Add(this.btnArtikelWV);
            this.tabWarenverschiebung.Controls.Add(this.btnDruckeLieferscheineAuswahl);
            this.tabWarenverschiebung.Controls.Add(this.btnDruckeLieferscheine);
            this.tabWarenverschiebung.Controls.Add(this.btnBearbeiteWV);
            this.tabWarenverschiebung.Controls.Add(this.btnLoescheWV_Auswahl);
            this.tabWarenverschiebung.Controls.Add(this.btnBucheWV_Auswahl);
            this.tabWarenverschiebung.Controls.Add(this.btnBucheWV_Alle);
            this.tabWarenverschiebung.Controls.Add(this.ugWV);
            this.tabWarenverschiebung.Location = new System.Drawing.Point(4, 22);
            this.tabWarenverschiebung.Name = "tabWarenverschiebung";
            this.tabWarenverschiebung.Size = new System.Drawing.Size(980, 538);
            this.tabWarenverschiebung.TabIndex = 2;
            this.tabWarenverschiebung.Text = "Warenverschiebung|117, 7, 4";
            this.tabWarenverschiebung.UseVisualStyleBackColor = true;
            // 
            // btnArtikelWV
            // 
            this.btnArtikelWV.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnArtikelWV.Location = new System.Drawing.Point(8, 508);
            this.btnArtikelWV.Name = "btnArtikelWV";
            this.btnArtikelWV.Size = new System.Drawing.Size(120, 23);
            this.btnArtikelWV.TabIndex = 58;
            this.btnArtikelWV.Text = "Artikel aufrufen|117, 7, 48";
            this.btnArtikelWV.Click += new System.EventHandler(this.btnArtikelWV_Click);
            // 
            // btnDruckeLieferscheineAuswahl
            // 
            this.btnDruckeLieferscheineAuswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDruckeLieferscheineAuswahl.Location = new System.Drawing.Point(560, 508);
            this.btnDruckeLieferscheineAuswahl.Name = "btnDruckeLieferscheineAuswahl";
            this.btnDruckeLieferscheineAuswahl.Size = new System.Drawing.Size(216, 23);
            this.btnDruckeLieferscheineAuswahl.TabIndex = 57;
            this.btnDruckeLieferscheineAuswahl.Text = "WV-Lieferscheine für Auswahl drucken|117, 7, 41";
            this.btnDruckeLieferscheineAuswahl.Click += new System.EventHandler(this.btnDruckeLieferscheineAuswahl_Click);
            // 
            // btnDruckeLieferscheine
            // 
            this.btnDruckeLieferscheine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDruckeLieferscheine.Location = new System.Drawing.Point(392, 508);
            this.btnDruckeLieferscheine.Name = "btnDruckeLieferscheine";
            this.btnDruckeLieferscheine.Size = new System.Drawing.Size(160, 23);
            this.btnDruckeLieferscheine.TabIndex = 57;
            this.btnDruckeLieferscheine.Text = "WV-Lieferscheine drucken|117, 7, 24";
            this.btnDruckeLieferscheine.Click += new System.EventHandler(this.btnDruckeLieferscheine_Click);
            // 
            // btnBearbeiteWV
            // 
            this.btnBearbeiteWV.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBearbeiteWV.Location = new System.Drawing.Point(910, 508);
            this.btnBearbeiteWV.Name = "btnBearbeiteWV";
            this.btnBearbeiteWV.Size = new System.Drawing.Size(66, 23);
            this.btnBearbeiteWV.TabIndex = 5;
            this.btnBearbeiteWV.Text = "Bearbeiten ...|117, 7, 33";
            this.btnBearbeiteWV.Visible = false;
            this.btnBearbeiteWV.Click += new System.EventHandler(this.btnBearbeiteWV_Click);
            // 
            // btnLoescheWV_Auswahl
            // 
            this.btnLoescheWV_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnLoescheWV_Auswahl.Location = new System.Drawing.Point(784, 508);
            this.btnLoescheWV_Auswahl.Name = "btnLoescheWV_Auswahl";
            this.btnLoescheWV_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnLoescheWV_Auswahl.TabIndex = 4;
            this.btnLoescheWV_Auswahl.Text = "Auswahl löschen|117, 7, 32";
            this.btnLoescheWV_Auswahl.Click += new System.EventHandler(this.btnLoescheWV_Auswahl_Click);
            // 
            // btnBucheWV_Auswahl
            // 
            this.btnBucheWV_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBucheWV_Auswahl.Location = new System.Drawing.Point(264, 508);
            this.btnBucheWV_Auswahl.Name = "btnBucheWV_Auswahl";
            this.btnBucheWV_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnBucheWV_Auswahl.TabIndex = 3;
            this.btnBucheWV_Auswahl.Text = "Auswahl buchen|117, 7, 31";
            this.btnBucheWV_Auswahl.Click += new System.EventHandler(this.btnBucheWV_Auswahl_Click);
            // 
            // btnBucheWV_Alle
            // 
            this.btnBucheWV_Alle.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnBucheWV_Alle.Location = new System.Drawing.Point(136, 508);
            this.btnBucheWV_Alle.Name = "btnBucheWV_Alle";
            this.btnBucheWV_Alle.Size = new System.Drawing.Size(120, 23);
            this.btnBucheWV_Alle.TabIndex = 2;
            this.btnBucheWV_Alle.Text = "Alle buchen|117, 7, 30";
            this.btnBucheWV_Alle.Click += new System.EventHandler(this.btnBucheWV_Alle_Click);
            // 
            // ugWV
            // 
            this.ugWV.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ugWV.DataSource = this.m_udsWV;
            appearance37.BackColor = System.Drawing.SystemColors.Window;
            appearance37.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugWV.DisplayLayout.Appearance = appearance37;
            ultraGridColumn48.Header.VisiblePosition = 0;
            ultraGridColumn48.Hidden = true;
            ultraGridColumn49.Header.VisiblePosition = 5;
            ultraGridColumn50.Header.VisiblePosition = 6;
            ultraGridColumn50.Hidden = true;
            ultraGridColumn51.Header.VisiblePosition = 7;
            ultraGridColumn51.Hidden = true;
            appearance38.TextHAlignAsString = "Center";
            ultraGridColumn52.CellAppearance = appearance38;
            ultraGridColumn52.Header.VisiblePosition = 12;
            ultraGridColumn52.Width = 40;
            ultraGridColumn53.Header.VisiblePosition = 4;
            ultraGridColumn53.Width = 40;
            ultraGridColumn54.Header.VisiblePosition = 8;
            ultraGridColumn54.Width = 80;
            ultraGridColumn55.Header.VisiblePosition = 2;
            ultraGridColumn55.Width = 40;
            ultraGridColumn56.Header.VisiblePosition = 3;
            ultraGridColumn56.Width = 40;
            ultraGridColumn57.Header.VisiblePosition = 1;
            ultraGridColumn57.Width = 40;
            ultraGridColumn58.Header.VisiblePosition = 10;
            appearance39.TextHAlignAsString = "Center";
            ultraGridColumn59.CellAppearance = appearance39;
            ultraGridColumn59.Header.VisiblePosition = 11;
            ultraGridColumn59.Width = 50;
            ultraGridColumn60.Header.VisiblePosition = 13;
            ultraGridColumn60.Hidden = true;
            ultraGridColumn61.Header.VisiblePosition = 16;
            ultraGridColumn61.Width = 200;
            appearance40.TextHAlignAsString = "Center";
            ultraGridColumn62.CellAppearance = appearance40;
            ultraGridColumn62.Header.VisiblePosition = 17;
            ultraGridColumn62.Width = 40;
            appearance41.TextHAlignAsString = "Center";
            ultraGridColumn63.CellAppearance = appearance41;
            ultraGridColumn63.Header.VisiblePosition = 18;
            ultraGridColumn63.Width = 40;
            ultraGridColumn64.Header.VisiblePosition = 9;
            ultraGridColumn64.MinWidth = 60;
            ultraGridColumn64.Width = 60;
            ultraGridColumn65.Header.VisiblePosition = 14;
            ultraGridColumn66.Header.VisiblePosition = 15;
            ultraGridColumn67.Header.VisiblePosition = 19;
            ultraGridBand3.Columns.AddRange(new object[] {
            ultraGridColumn48,
            ultraGridColumn49,
            ultraGridColumn50,
            ultraGridColumn51,
            ultraGridColumn52,
            ultraGridColumn53,
            ultraGridColumn54,
            ultraGridColumn55,
            ultraGridColumn56,
            ultraGridColumn57,
            ultraGridColumn58,
            ultraGridColumn59,
            ultraGridColumn60,
            ultraGridColumn61,
            ultraGridColumn62,
            ultraGridColumn63,
            ultraGridColumn64,
            ultraGridColumn65,
            ultraGridColumn66,
            ultraGridColumn67});
            this.ugWV.DisplayLayout.BandsSerializer.Add(ultraGridBand3);
            this.ugWV.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugWV.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance42.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance42.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance42.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance42.BorderColor = System.Drawing.SystemColors.Window;
            this.ugWV.DisplayLayout.GroupByBox.Appearance = appearance42;
            appearance43.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugWV.DisplayLayout.GroupByBox.BandLabelAppearance = appearance43;
            this.ugWV.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance44.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance44.BackColor2 = System.Drawing.SystemColors.Control;
            appearance44.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance44.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugWV.DisplayLayout.GroupByBox.PromptAppearance = appearance44;
            this.ugWV.DisplayLayout.MaxColScrollRegions = 1;
            this.ugWV.DisplayLayout.MaxRowScrollRegions = 1;
            appearance45.BackColor = System.Drawing.SystemColors.Window;
            appearance45.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugWV.DisplayLayout.Override.ActiveCellAppearance = appearance45;
            appearance46.BackColor = System.Drawing.SystemColors.Highlight;
            appearance46.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugWV.DisplayLayout.Override.ActiveRowAppearance = appearance46;
            this.ugWV.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes;
            this.ugWV.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugWV.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugWV.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugWV.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance47.BackColor = System.Drawing.SystemColors.Window;
            this.ugWV.DisplayLayout.Override.CardAreaAppearance = appearance47;
            appearance48.BorderColor = System.Drawing.Color.Silver;
            appearance48.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugWV.DisplayLayout.Override.CellAppearance = appearance48;
            this.ugWV.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugWV.DisplayLayout.Override.CellPadding = 0;
            this.ugWV.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance49.BackColor = System.Drawing.SystemColors.Control;
            appearance49.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance49.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance49.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance49.BorderColor = System.Drawing.SystemColors.Window;
            this.ugWV.DisplayLayout.Override.GroupByRowAppearance = appearance49;
            appearance50.TextHAlignAsString = "Left";
            this.ugWV.DisplayLayout.Override.HeaderAppearance = appearance50;
            this.ugWV.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugWV.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance51.BackColor = System.Drawing.SystemColors.Window;
            appearance51.BorderColor = System.Drawing.Color.Silver;
            this.ugWV.DisplayLayout.Override.RowAppearance = appearance51;
            this.ugWV.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugWV.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            appearance52.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugWV.DisplayLayout.Override.TemplateAddRowAppearance = appearance52;
            this.ugWV.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugWV.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugWV.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugWV.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugWV.Location = new System.Drawing.Point(8, 8);
            this.ugWV.Name = "ugWV";
            this.ugWV.Size = new System.Drawing.Size(968, 494);
            this.ugWV.TabIndex = 1;
            this.ugWV.Text = "ultraGrid1";
            this.ugWV.InitializeLayout += new Infragistics.Win.UltraWinGrid.InitializeLayoutEventHandler(this.ugWV_InitializeLayout);
            // 
            // m_udsWV
            // 
            ultraDataColumn48.DefaultValue = "";
            ultraDataColumn49.DefaultValue = "";
            ultraDataColumn50.DefaultValue = "";
            ultraDataColumn51.DataType = typeof(int);
            ultraDataColumn51.DefaultValue = 0;
            ultraDataColumn52.DataType = typeof(int);
            ultraDataColumn52.DefaultValue = 0;
            ultraDataColumn53.DefaultValue = "";
            ultraDataColumn54.DefaultValue = "";
            ultraDataColumn55.DefaultValue = "";
            ultraDataColumn56.DefaultValue = "";
            ultraDataColumn57.DefaultValue = "";
            ultraDataColumn58.DefaultValue = "";
            ultraDataColumn59.DefaultValue = "";
            ultraDataColumn60.DataType = typeof(int);
            ultraDataColumn60.DefaultValue = 0;
            ultraDataColumn61.DefaultValue = "";
            ultraDataColumn62.DataType = typeof(int);
            ultraDataColumn62.DefaultValue = 0;
            ultraDataColumn63.DataType = typeof(bool);
            ultraDataColumn63.DefaultValue = false;
            ultraDataColumn64.DefaultValue = "";
            ultraDataColumn65.DefaultValue = "";
            ultraDataColumn66.DefaultValue = "";
            ultraDataColumn67.DefaultValue = "";
            this.m_udsWV.Band.Columns.AddRange(new object[] {
            ultraDataColumn48,
            ultraDataColumn49,
            ultraDataColumn50,
            ultraDataColumn51,
            ultraDataColumn52,
            ultraDataColumn53,
            ultraDataColumn54,
            ultraDataColumn55,
            ultraDataColumn56,
            ultraDataColumn57,
            ultraDataColumn58,
            ultraDataColumn59,
            ultraDataColumn60,
            ultraDataColumn61,
            ultraDataColumn62,
            ultraDataColumn63,
            ultraDataColumn64,
            ultraDataColumn65,
            ultraDataColumn66,
            ultraDataColumn67});
            // 
            // tabDokumente
            // 
            this.tabDokumente.Controls.Add(this.btnOeffneDokument_Auswahl);
            this.tabDokumente.Controls.Add(this.btnDruckeDokumente_Auswahl);
            this.tabDokumente.Controls.Add(this.btnErledigeDokumente_Auswahl);
            this.tabDokumente.Controls.Add(this.wbDokument);
            this.tabDokumente.Controls.Add(this.ugDokumente);
            this.tabDokumente.Location = new System.Drawing.Point(4, 22);
            this.tabDokumente.Name = "tabDokumente";
            this.tabDokumente.Size = new System.Drawing.Size(980, 538);
            this.tabDokumente.TabIndex = 4;
            this.tabDokumente.Text = "Dokumente|117, 7, 25";
            this.tabDokumente.UseVisualStyleBackColor = true;
            // 
            // btnOeffneDokument_Auswahl
            // 
            this.btnOeffneDokument_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOeffneDokument_Auswahl.Location = new System.Drawing.Point(151, 508);
            this.btnOeffneDokument_Auswahl.Name = "btnOeffneDokument_Auswahl";
            this.btnOeffneDokument_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnOeffneDokument_Auswahl.TabIndex = 6;
            this.btnOeffneDokument_Auswahl.Text = "Auswahl öffnen|117, 7, 37";
            this.btnOeffneDokument_Auswahl.Click += new System.EventHandler(this.btnOeffneDokument_Auswahl_Click);
            // 
            // btnDruckeDokumente_Auswahl
            // 
            this.btnDruckeDokumente_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDruckeDokumente_Auswahl.Location = new System.Drawing.Point(8, 508);
            this.btnDruckeDokumente_Auswahl.Name = "btnDruckeDokumente_Auswahl";
            this.btnDruckeDokumente_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnDruckeDokumente_Auswahl.TabIndex = 5;
            this.btnDruckeDokumente_Auswahl.Text = "Auswahl drucken|117, 7, 35";
            this.btnDruckeDokumente_Auswahl.Click += new System.EventHandler(this.btnDruckeDokumente_Auswahl_Click);
            // 
            // btnErledigeDokumente_Auswahl
            // 
            this.btnErledigeDokumente_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnErledigeDokumente_Auswahl.Location = new System.Drawing.Point(288, 508);
            this.btnErledigeDokumente_Auswahl.Name = "btnErledigeDokumente_Auswahl";
            this.btnErledigeDokumente_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnErledigeDokumente_Auswahl.TabIndex = 4;
            this.btnErledigeDokumente_Auswahl.Text = "Auswahl erledigen|117, 7, 36";
            this.btnErledigeDokumente_Auswahl.Click += new System.EventHandler(this.btnErledigeDokumente_Auswahl_Click);
            // 
            // wbDokument
            // 
            this.wbDokument.AllowWebBrowserDrop = false;
            this.wbDokument.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.wbDokument.IsWebBrowserContextMenuEnabled = false;
            this.wbDokument.Location = new System.Drawing.Point(416, 8);
            this.wbDokument.MinimumSize = new System.Drawing.Size(20, 20);
            this.wbDokument.Name = "wbDokument";
            this.wbDokument.Size = new System.Drawing.Size(552, 504);
            this.wbDokument.TabIndex = 3;
            this.wbDokument.Visible = false;
            // 
            // ugDokumente
            // 
            this.ugDokumente.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.ugDokumente.DataMember = "Band 0";
            this.ugDokumente.DataSource = this.m_udsDokumente;
            appearance53.BackColor = System.Drawing.SystemColors.Window;
            appearance53.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugDokumente.DisplayLayout.Appearance = appearance53;
            ultraGridColumn68.Format = "dd.MM.yyyy  HH:mm:ss";
            ultraGridColumn68.Header.VisiblePosition = 0;
            ultraGridColumn68.Width = 112;
            ultraGridColumn69.Header.VisiblePosition = 1;
            ultraGridColumn69.Hidden = true;
            ultraGridColumn69.Width = 255;
            ultraGridColumn70.Header.VisiblePosition = 2;
            ultraGridColumn70.Width = 244;
            ultraGridColumn71.Header.VisiblePosition = 3;
            ultraGridColumn71.Hidden = true;
            ultraGridBand4.Columns.AddRange(new object[] {
            ultraGridColumn68,
            ultraGridColumn69,
            ultraGridColumn70,
            ultraGridColumn71});
            this.ugDokumente.DisplayLayout.BandsSerializer.Add(ultraGridBand4);
            this.ugDokumente.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugDokumente.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance54.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance54.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance54.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance54.BorderColor = System.Drawing.SystemColors.Window;
            this.ugDokumente.DisplayLayout.GroupByBox.Appearance = appearance54;
            appearance55.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugDokumente.DisplayLayout.GroupByBox.BandLabelAppearance = appearance55;
            this.ugDokumente.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance56.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance56.BackColor2 = System.Drawing.SystemColors.Control;
            appearance56.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance56.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugDokumente.DisplayLayout.GroupByBox.PromptAppearance = appearance56;
            this.ugDokumente.DisplayLayout.MaxColScrollRegions = 1;
            this.ugDokumente.DisplayLayout.MaxRowScrollRegions = 1;
            appearance57.BackColor = System.Drawing.SystemColors.Window;
            appearance57.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugDokumente.DisplayLayout.Override.ActiveCellAppearance = appearance57;
            appearance58.BackColor = System.Drawing.SystemColors.Highlight;
            appearance58.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugDokumente.DisplayLayout.Override.ActiveRowAppearance = appearance58;
            this.ugDokumente.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes;
            this.ugDokumente.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugDokumente.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugDokumente.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugDokumente.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance59.BackColor = System.Drawing.SystemColors.Window;
            this.ugDokumente.DisplayLayout.Override.CardAreaAppearance = appearance59;
            appearance60.BorderColor = System.Drawing.Color.Silver;
            appearance60.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugDokumente.DisplayLayout.Override.CellAppearance = appearance60;
            this.ugDokumente.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugDokumente.DisplayLayout.Override.CellPadding = 0;
            this.ugDokumente.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance61.BackColor = System.Drawing.SystemColors.Control;
            appearance61.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance61.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance61.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance61.BorderColor = System.Drawing.SystemColors.Window;
            this.ugDokumente.DisplayLayout.Override.GroupByRowAppearance = appearance61;
            appearance62.TextHAlignAsString = "Left";
            this.ugDokumente.DisplayLayout.Override.HeaderAppearance = appearance62;
            this.ugDokumente.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugDokumente.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance63.BackColor = System.Drawing.SystemColors.Window;
            appearance63.BorderColor = System.Drawing.Color.Silver;
            this.ugDokumente.DisplayLayout.Override.RowAppearance = appearance63;
            this.ugDokumente.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugDokumente.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            appearance64.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugDokumente.DisplayLayout.Override.TemplateAddRowAppearance = appearance64;
            this.ugDokumente.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugDokumente.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugDokumente.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugDokumente.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugDokumente.Location = new System.Drawing.Point(8, 8);
            this.ugDokumente.Name = "ugDokumente";
            this.ugDokumente.Size = new System.Drawing.Size(400, 494);
            this.ugDokumente.TabIndex = 2;
            this.ugDokumente.Text = "ugDokumente";
            this.ugDokumente.AfterRowActivate += new System.EventHandler(this.ugDokumente_AfterRowActivate);
            // 
            // m_udsDokumente
            // 
            ultraDataColumn68.DataType = typeof(System.DateTime);
            ultraDataColumn69.DefaultValue = "";
            ultraDataColumn70.DefaultValue = "";
            this.m_udsDokumente.Band.Columns.AddRange(new object[] {
            ultraDataColumn68,
            ultraDataColumn69,
            ultraDataColumn70,
            ultraDataColumn71});
            // 
            // tabProtokolle
            // 
            this.tabProtokolle.Controls.Add(this.btnProtokollGeheZuDatum);
            this.tabProtokolle.Controls.Add(this.btnProtokollGeheZuEnde);
            this.tabProtokolle.Controls.Add(this.btnProtokollGeheZuAnfang);
            this.tabProtokolle.Controls.Add(this.btnErledigeProtokolle_Auswahl);
            this.tabProtokolle.Controls.Add(this.btnProtokollWeitersuchen);
            this.tabProtokolle.Controls.Add(this.btnProtokollSucheText);
            this.tabProtokolle.Controls.Add(this.btnDruckeProtokolle_Auswahl);
            this.tabProtokolle.Controls.Add(this.txtProtokoll);
            this.tabProtokolle.Controls.Add(this.ugProtokolle);
            this.tabProtokolle.Location = new System.Drawing.Point(4, 22);
            this.tabProtokolle.Name = "tabProtokolle";
            this.tabProtokolle.Size = new System.Drawing.Size(980, 538);
            this.tabProtokolle.TabIndex = 3;
            this.tabProtokolle.Text = "Protokolle|117, 7, 5";
            this.tabProtokolle.UseVisualStyleBackColor = true;
            // 
            // btnProtokollGeheZuDatum
            // 
            this.btnProtokollGeheZuDatum.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnProtokollGeheZuDatum.Location = new System.Drawing.Point(642, 508);
            this.btnProtokollGeheZuDatum.Name = "btnProtokollGeheZuDatum";
            this.btnProtokollGeheZuDatum.Size = new System.Drawing.Size(108, 23);
            this.btnProtokollGeheZuDatum.TabIndex = 7;
            this.btnProtokollGeheZuDatum.Text = "Gehe zu Datum|117, 7, 56";
            this.btnProtokollGeheZuDatum.Click += new System.EventHandler(this.btnProtokollGeheZuDatum_Click);
            // 
            // btnProtokollGeheZuEnde
            // 
            this.btnProtokollGeheZuEnde.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnProtokollGeheZuEnde.Location = new System.Drawing.Point(528, 508);
            this.btnProtokollGeheZuEnde.Name = "btnProtokollGeheZuEnde";
            this.btnProtokollGeheZuEnde.Size = new System.Drawing.Size(108, 23);
            this.btnProtokollGeheZuEnde.TabIndex = 6;
            this.btnProtokollGeheZuEnde.Text = "Gehe zu Ende|117, 7, 57";
            this.btnProtokollGeheZuEnde.Click += new System.EventHandler(this.btnProtokollGeheZuEnde_Click);
            // 
            // btnProtokollGeheZuAnfang
            // 
            this.btnProtokollGeheZuAnfang.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnProtokollGeheZuAnfang.Location = new System.Drawing.Point(414, 508);
            this.btnProtokollGeheZuAnfang.Name = "btnProtokollGeheZuAnfang";
            this.btnProtokollGeheZuAnfang.Size = new System.Drawing.Size(108, 23);
            this.btnProtokollGeheZuAnfang.TabIndex = 5;
            this.btnProtokollGeheZuAnfang.Text = "Gehe zu Anfang|117, 7, 55";
            this.btnProtokollGeheZuAnfang.Click += new System.EventHandler(this.btnProtokollGeheZuAnfang_Click);
            // 
            // btnErledigeProtokolle_Auswahl
            // 
            this.btnErledigeProtokolle_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnErledigeProtokolle_Auswahl.Location = new System.Drawing.Point(288, 508);
            this.btnErledigeProtokolle_Auswahl.Name = "btnErledigeProtokolle_Auswahl";
            this.btnErledigeProtokolle_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnErledigeProtokolle_Auswahl.TabIndex = 4;
            this.btnErledigeProtokolle_Auswahl.Text = "Auswahl erledigen|117, 7, 36";
            this.btnErledigeProtokolle_Auswahl.Click += new System.EventHandler(this.btnErledigeProtokolle_Auswahl_Click);
            // 
            // btnProtokollWeitersuchen
            // 
            this.btnProtokollWeitersuchen.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnProtokollWeitersuchen.Location = new System.Drawing.Point(872, 508);
            this.btnProtokollWeitersuchen.Name = "btnProtokollWeitersuchen";
            this.btnProtokollWeitersuchen.Size = new System.Drawing.Size(96, 23);
            this.btnProtokollWeitersuchen.TabIndex = 3;
            this.btnProtokollWeitersuchen.Text = "Weitersuchen|117, 7, 51";
            this.btnProtokollWeitersuchen.Click += new System.EventHandler(this.btnProtokollWeitersuchen_Click);
            // 
            // btnProtokollSucheText
            // 
            this.btnProtokollSucheText.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnProtokollSucheText.Location = new System.Drawing.Point(770, 508);
            this.btnProtokollSucheText.Name = "btnProtokollSucheText";
            this.btnProtokollSucheText.Size = new System.Drawing.Size(96, 23);
            this.btnProtokollSucheText.TabIndex = 3;
            this.btnProtokollSucheText.Text = "Suche Text ...|117, 7, 50";
            this.btnProtokollSucheText.Click += new System.EventHandler(this.btnProtokollSucheText_Click);
            // 
            // btnDruckeProtokolle_Auswahl
            // 
            this.btnDruckeProtokolle_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDruckeProtokolle_Auswahl.Location = new System.Drawing.Point(8, 508);
            this.btnDruckeProtokolle_Auswahl.Name = "btnDruckeProtokolle_Auswahl";
            this.btnDruckeProtokolle_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnDruckeProtokolle_Auswahl.TabIndex = 3;
            this.btnDruckeProtokolle_Auswahl.Text = "Auswahl drucken|117, 7, 35";
            this.btnDruckeProtokolle_Auswahl.Click += new System.EventHandler(this.btnDruckeProtokolle_Auswahl_Click);
            // 
            // txtProtokoll
            // 
            this.txtProtokoll.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProtokoll.BackColor = System.Drawing.Color.White;
            this.txtProtokoll.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtProtokoll.Location = new System.Drawing.Point(416, 8);
            this.txtProtokoll.Multiline = true;
            this.txtProtokoll.Name = "txtProtokoll";
            this.txtProtokoll.ReadOnly = true;
            this.txtProtokoll.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtProtokoll.Size = new System.Drawing.Size(552, 494);
            this.txtProtokoll.TabIndex = 2;
            // 
            // ugProtokolle
            // 
            this.ugProtokolle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.ugProtokolle.DataMember = "Band 0";
            this.ugProtokolle.DataSource = this.m_udsProtokolle;
            appearance65.BackColor = System.Drawing.SystemColors.Window;
            appearance65.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugProtokolle.DisplayLayout.Appearance = appearance65;
            ultraGridColumn72.Format = "dd.MM.yyyy  HH:mm:ss";
            ultraGridColumn72.Header.VisiblePosition = 0;
            ultraGridColumn72.Width = 112;
            ultraGridColumn73.Header.VisiblePosition = 1;
            ultraGridColumn73.Width = 246;
            ultraGridColumn74.Header.VisiblePosition = 2;
            ultraGridColumn74.Hidden = true;
            ultraGridColumn75.Header.VisiblePosition = 3;
            ultraGridColumn75.Hidden = true;
            ultraGridColumn76.Header.VisiblePosition = 4;
            ultraGridColumn76.Hidden = true;
            ultraGridBand5.Columns.AddRange(new object[] {
            ultraGridColumn72,
            ultraGridColumn73,
            ultraGridColumn74,
            ultraGridColumn75,
            ultraGridColumn76});
            this.ugProtokolle.DisplayLayout.BandsSerializer.Add(ultraGridBand5);
            this.ugProtokolle.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugProtokolle.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance66.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance66.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance66.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance66.BorderColor = System.Drawing.SystemColors.Window;
            this.ugProtokolle.DisplayLayout.GroupByBox.Appearance = appearance66;
            appearance67.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugProtokolle.DisplayLayout.GroupByBox.BandLabelAppearance = appearance67;
            this.ugProtokolle.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance68.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance68.BackColor2 = System.Drawing.SystemColors.Control;
            appearance68.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance68.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugProtokolle.DisplayLayout.GroupByBox.PromptAppearance = appearance68;
            appearance69.BackColor = System.Drawing.SystemColors.Window;
            appearance69.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugProtokolle.DisplayLayout.Override.ActiveCellAppearance = appearance69;
            appearance70.BackColor = System.Drawing.SystemColors.Highlight;
            appearance70.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugProtokolle.DisplayLayout.Override.ActiveRowAppearance = appearance70;
            this.ugProtokolle.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes;
            this.ugProtokolle.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugProtokolle.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugProtokolle.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugProtokolle.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance71.BackColor = System.Drawing.SystemColors.Window;
            this.ugProtokolle.DisplayLayout.Override.CardAreaAppearance = appearance71;
            appearance72.BorderColor = System.Drawing.Color.Silver;
            appearance72.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugProtokolle.DisplayLayout.Override.CellAppearance = appearance72;
            this.ugProtokolle.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugProtokolle.DisplayLayout.Override.CellPadding = 0;
            this.ugProtokolle.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance73.BackColor = System.Drawing.SystemColors.Control;
            appearance73.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance73.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance73.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance73.BorderColor = System.Drawing.SystemColors.Window;
            this.ugProtokolle.DisplayLayout.Override.GroupByRowAppearance = appearance73;
            appearance74.TextHAlignAsString = "Left";
            this.ugProtokolle.DisplayLayout.Override.HeaderAppearance = appearance74;
            this.ugProtokolle.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugProtokolle.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance75.BackColor = System.Drawing.SystemColors.Window;
            appearance75.BorderColor = System.Drawing.Color.Silver;
            this.ugProtokolle.DisplayLayout.Override.RowAppearance = appearance75;
            this.ugProtokolle.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugProtokolle.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            appearance76.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugProtokolle.DisplayLayout.Override.TemplateAddRowAppearance = appearance76;
            this.ugProtokolle.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugProtokolle.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugProtokolle.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugProtokolle.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugProtokolle.Location = new System.Drawing.Point(8, 8);
            this.ugProtokolle.Name = "ugProtokolle";
            this.ugProtokolle.Size = new System.Drawing.Size(400, 494);
            this.ugProtokolle.TabIndex = 1;
            this.ugProtokolle.Text = "ultraGrid1";
            this.ugProtokolle.AfterRowActivate += new System.EventHandler(this.ugProtokolle_AfterRowActivate);
            // 
            // m_udsProtokolle
            // 
            ultraDataColumn72.DataType = typeof(System.DateTime);
            ultraDataColumn73.DefaultValue = "";
            ultraDataColumn74.DefaultValue = "";
            ultraDataColumn76.DataType = typeof(int);
            ultraDataColumn76.DefaultValue = 0;
            this.m_udsProtokolle.Band.Columns.AddRange(new object[] {
            ultraDataColumn72,
            ultraDataColumn73,
            ultraDataColumn74,
            ultraDataColumn75,
            ultraDataColumn76});
            // 
            // tabProtokolleKassen
            // 
            this.tabProtokolleKassen.Controls.Add(this.btnErledigeProtokolleKassen_Auswahl);
            this.tabProtokolleKassen.Controls.Add(this.btnDruckeProtokolleKassen_Auswahl);
            this.tabProtokolleKassen.Controls.Add(this.txtProtokollKassen);
            this.tabProtokolleKassen.Controls.Add(this.ugProtokolleKassen);
            this.tabProtokolleKassen.Location = new System.Drawing.Point(4, 22);
            this.tabProtokolleKassen.Name = "tabProtokolleKassen";
            this.tabProtokolleKassen.Size = new System.Drawing.Size(980, 538);
            this.tabProtokolleKassen.TabIndex = 5;
            this.tabProtokolleKassen.Text = "Protokolle Kassen|117, 7, 49";
            this.tabProtokolleKassen.UseVisualStyleBackColor = true;
            // 
            // btnErledigeProtokolleKassen_Auswahl
            // 
            this.btnErledigeProtokolleKassen_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnErledigeProtokolleKassen_Auswahl.Location = new System.Drawing.Point(288, 508);
            this.btnErledigeProtokolleKassen_Auswahl.Name = "btnErledigeProtokolleKassen_Auswahl";
            this.btnErledigeProtokolleKassen_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnErledigeProtokolleKassen_Auswahl.TabIndex = 8;
            this.btnErledigeProtokolleKassen_Auswahl.Text = "Auswahl erledigen|117, 7, 36";
            this.btnErledigeProtokolleKassen_Auswahl.Visible = false;
            this.btnErledigeProtokolleKassen_Auswahl.Click += new System.EventHandler(this.btnErledigeProtokolleKassen_Auswahl_Click);
            // 
            // btnDruckeProtokolleKassen_Auswahl
            // 
            this.btnDruckeProtokolleKassen_Auswahl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDruckeProtokolleKassen_Auswahl.Location = new System.Drawing.Point(8, 508);
            this.btnDruckeProtokolleKassen_Auswahl.Name = "btnDruckeProtokolleKassen_Auswahl";
            this.btnDruckeProtokolleKassen_Auswahl.Size = new System.Drawing.Size(120, 23);
            this.btnDruckeProtokolleKassen_Auswahl.TabIndex = 7;
            this.btnDruckeProtokolleKassen_Auswahl.Text = "Auswahl drucken|117, 7, 35";
            this.btnDruckeProtokolleKassen_Auswahl.Visible = false;
            this.btnDruckeProtokolleKassen_Auswahl.Click += new System.EventHandler(this.btnDruckeProtokolleKassen_Auswahl_Click);
            // 
            // txtProtokollKassen
            // 
            this.txtProtokollKassen.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtProtokollKassen.BackColor = System.Drawing.Color.White;
            this.txtProtokollKassen.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtProtokollKassen.Location = new System.Drawing.Point(416, 8);
            this.txtProtokollKassen.Multiline = true;
            this.txtProtokollKassen.Name = "txtProtokollKassen";
            this.txtProtokollKassen.ReadOnly = true;
            this.txtProtokollKassen.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtProtokollKassen.Size = new System.Drawing.Size(552, 504);
            this.txtProtokollKassen.TabIndex = 6;
            // 
            // ugProtokolleKassen
            // 
            this.ugProtokolleKassen.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.ugProtokolleKassen.DataMember = "Band 0";
            this.ugProtokolleKassen.DataSource = this.m_udsProtokolleKassen;
            appearance77.BackColor = System.Drawing.SystemColors.Window;
            appearance77.BorderColor = System.Drawing.SystemColors.InactiveCaption;
            this.ugProtokolleKassen.DisplayLayout.Appearance = appearance77;
            ultraGridColumn77.Format = "dd.MM.yyyy  HH:mm:ss";
            ultraGridColumn77.Header.VisiblePosition = 0;
            ultraGridColumn77.Width = 112;
            ultraGridColumn78.Header.VisiblePosition = 1;
            ultraGridColumn78.Width = 246;
            ultraGridColumn79.Header.VisiblePosition = 2;
            ultraGridColumn79.Hidden = true;
            ultraGridColumn80.Header.VisiblePosition = 3;
            ultraGridColumn80.Hidden = true;
            ultraGridColumn81.Header.VisiblePosition = 4;
            ultraGridColumn81.Hidden = true;
            ultraGridBand6.Columns.AddRange(new object[] {
            ultraGridColumn77,
            ultraGridColumn78,
            ultraGridColumn79,
            ultraGridColumn80,
            ultraGridColumn81});
            this.ugProtokolleKassen.DisplayLayout.BandsSerializer.Add(ultraGridBand6);
            this.ugProtokolleKassen.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            this.ugProtokolleKassen.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False;
            appearance78.BackColor = System.Drawing.SystemColors.ActiveBorder;
            appearance78.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance78.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical;
            appearance78.BorderColor = System.Drawing.SystemColors.Window;
            this.ugProtokolleKassen.DisplayLayout.GroupByBox.Appearance = appearance78;
            appearance79.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugProtokolleKassen.DisplayLayout.GroupByBox.BandLabelAppearance = appearance79;
            this.ugProtokolleKassen.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            appearance80.BackColor = System.Drawing.SystemColors.ControlLightLight;
            appearance80.BackColor2 = System.Drawing.SystemColors.Control;
            appearance80.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance80.ForeColor = System.Drawing.SystemColors.GrayText;
            this.ugProtokolleKassen.DisplayLayout.GroupByBox.PromptAppearance = appearance80;
            this.ugProtokolleKassen.DisplayLayout.MaxColScrollRegions = 1;
            this.ugProtokolleKassen.DisplayLayout.MaxRowScrollRegions = 1;
            appearance81.BackColor = System.Drawing.SystemColors.Window;
            appearance81.ForeColor = System.Drawing.SystemColors.ControlText;
            this.ugProtokolleKassen.DisplayLayout.Override.ActiveCellAppearance = appearance81;
            appearance82.BackColor = System.Drawing.SystemColors.Highlight;
            appearance82.ForeColor = System.Drawing.SystemColors.HighlightText;
            this.ugProtokolleKassen.DisplayLayout.Override.ActiveRowAppearance = appearance82;
            this.ugProtokolleKassen.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes;
            this.ugProtokolleKassen.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False;
            this.ugProtokolleKassen.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False;
            this.ugProtokolleKassen.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted;
            this.ugProtokolleKassen.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted;
            appearance83.BackColor = System.Drawing.SystemColors.Window;
            this.ugProtokolleKassen.DisplayLayout.Override.CardAreaAppearance = appearance83;
            appearance84.BorderColor = System.Drawing.Color.Silver;
            appearance84.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter;
            this.ugProtokolleKassen.DisplayLayout.Override.CellAppearance = appearance84;
            this.ugProtokolleKassen.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect;
            this.ugProtokolleKassen.DisplayLayout.Override.CellPadding = 0;
            this.ugProtokolleKassen.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand;
            appearance85.BackColor = System.Drawing.SystemColors.Control;
            appearance85.BackColor2 = System.Drawing.SystemColors.ControlDark;
            appearance85.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element;
            appearance85.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal;
            appearance85.BorderColor = System.Drawing.SystemColors.Window;
            this.ugProtokolleKassen.DisplayLayout.Override.GroupByRowAppearance = appearance85;
            appearance86.TextHAlignAsString = "Left";
            this.ugProtokolleKassen.DisplayLayout.Override.HeaderAppearance = appearance86;
            this.ugProtokolleKassen.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti;
            this.ugProtokolleKassen.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand;
            appearance87.BackColor = System.Drawing.SystemColors.Window;
            appearance87.BorderColor = System.Drawing.Color.Silver;
            this.ugProtokolleKassen.DisplayLayout.Override.RowAppearance = appearance87;
            this.ugProtokolleKassen.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None;
            this.ugProtokolleKassen.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None;
            appearance88.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ugProtokolleKassen.DisplayLayout.Override.TemplateAddRowAppearance = appearance88;
            this.ugProtokolleKassen.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill;
            this.ugProtokolleKassen.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate;
            this.ugProtokolleKassen.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl;
            this.ugProtokolleKassen.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand;
            this.ugProtokolleKassen.Location = new System.Drawing.Point(8, 8);
            this.ugProtokolleKassen.Name = "ugProtokolleKassen";
            this.ugProtokolleKassen.Size = new System.Drawing.Size(400, 494);
            this.ugProtokolleKassen.TabIndex = 5;
            this.ugProtokolleKassen.Text = "ultraGrid1";
            this.ugProtokolleKassen.AfterRowActivate += new System.EventHandler(this.ugProtokolleKassen_AfterRowActivate);
            // 
            // m_udsProtokolleKassen
            // 
            ultraDataColumn77.DataType = typeof(System.DateTime);
            ultraDataColumn78.DefaultValue = "";
            ultraDataColumn79.DefaultValue = "";
            ultraDataColumn81.DataType = typeof(int);
            ultraDataColumn81.DefaultValue = 0;
            this.m_udsProtokolleKassen.Band.Columns.AddRange(new object[] {
            ultraDataColumn77,
            ultraDataColumn78,
            ultraDataColumn79,
            ultraDataColumn80,
            ultraDataColumn81});
            // 
            // chkStatusGebucht
            // 
            this.chkStatusGebucht.AutoSize = true;
            this.chkStatusGebucht.Location = new System.Drawing.Point(15, 54);
            this.chkStatusGebucht.Name = "chkStatusGebucht";
            this.chkStatusGebucht.Size = new System.Drawing.Size(109, 17);
            this.chkStatusGebucht.TabIndex = 9;
            this.chkStatusGebucht.Text = "gebucht|117, 8, 3";
            this.chkStatusGebucht.UseVisualStyleBackColor = true;
            this.chkStatusGebucht.Click += new System.EventHandler(this.chkFilterCheckBox_Click);
            // 
            // chkStatusUngebucht
            // 
            this.chkStatusUngebucht.AutoSize = true;
            this.chkStatusUngebucht.Checked = true;
            this.chkStatusUngebucht.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkStatusUngebucht.Location = new System.Drawing.Point(15, 34);
            this.chkStatusUngebucht.Name = "chkStatusUngebucht";
            this.chkStatusUngebucht.Size = new System.Drawing.Size(121, 17);
            this.chkStatusUngebucht.TabIndex = 10;
            this.chkStatusUngebucht.Text = "ungebucht|117, 8, 2";
            this.chkStatusUngebucht.UseVisualStyleBackColor = true;
            this.chkStatusUngebucht.Click += new System.EventHandler(this.chkFilterCheckBox_Click);
            // 
            // aI_Label1
            // 
            this.aI_Label1.AutoSize = true;
            this.aI_Label1.Location = new System.Drawing.Point(12, 14);
            this.aI_Label1.Name = "aI_Label1";
            this.aI_Label1.Size = new System.Drawing.Size(127, 13);
            this.aI_Label1.TabIndex = 11;
            this.aI_Label1.Text = "Buchungsstatus|117, 8, 1";
            // 
            // dtpImportDatumZeit_Bis
            // 
            this.dtpImportDatumZeit_Bis.Enabled = false;
            this.dtpImportDatumZeit_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpImportDatumZeit_Bis.Location = new System.Drawing.Point(817, 56);
            this.dtpImportDatumZeit_Bis.Name = "dtpImportDatumZeit_Bis";
            this.dtpImportDatumZeit_Bis.ShowUpDown = true;
            this.dtpImportDatumZeit_Bis.Size = new System.Drawing.Size(72, 20);
            this.dtpImportDatumZeit_Bis.TabIndex = 41;
            // 
            // dtpImportDatum_Bis
            // 
            this.dtpImportDatum_Bis.Enabled = false;
            this.dtpImportDatum_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpImportDatum_Bis.Location = new System.Drawing.Point(728, 56);
            this.dtpImportDatum_Bis.Name = "dtpImportDatum_Bis";
            this.dtpImportDatum_Bis.Size = new System.Drawing.Size(80, 20);
            this.dtpImportDatum_Bis.TabIndex = 38;
            // 
            // dtpImportDatumZeit_Von
            // 
            this.dtpImportDatumZeit_Von.CustomFormat = "";
            this.dtpImportDatumZeit_Von.Enabled = false;
            this.dtpImportDatumZeit_Von.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpImportDatumZeit_Von.Location = new System.Drawing.Point(817, 32);
            this.dtpImportDatumZeit_Von.Name = "dtpImportDatumZeit_Von";
            this.dtpImportDatumZeit_Von.ShowUpDown = true;
            this.dtpImportDatumZeit_Von.Size = new System.Drawing.Size(72, 20);
            this.dtpImportDatumZeit_Von.TabIndex = 32;
            // 
            // dtpImportDatum_Von
            // 
            this.dtpImportDatum_Von.CustomFormat = "";
            this.dtpImportDatum_Von.Enabled = false;
            this.dtpImportDatum_Von.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpImportDatum_Von.Location = new System.Drawing.Point(728, 32);
            this.dtpImportDatum_Von.Name = "dtpImportDatum_Von";
            this.dtpImportDatum_Von.Size = new System.Drawing.Size(80, 20);
            this.dtpImportDatum_Von.TabIndex = 35;
            // 
            // dtpBuchungDatumZeit_Bis
            // 
            this.dtpBuchungDatumZeit_Bis.Enabled = false;
            this.dtpBuchungDatumZeit_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpBuchungDatumZeit_Bis.Location = new System.Drawing.Point(608, 56);
            this.dtpBuchungDatumZeit_Bis.Name = "dtpBuchungDatumZeit_Bis";
            this.dtpBuchungDatumZeit_Bis.ShowUpDown = true;
            this.dtpBuchungDatumZeit_Bis.Size = new System.Drawing.Size(72, 20);
            this.dtpBuchungDatumZeit_Bis.TabIndex = 40;
            // 
            // dtpBuchungDatum_Bis
            // 
            this.dtpBuchungDatum_Bis.Enabled = false;
            this.dtpBuchungDatum_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpBuchungDatum_Bis.Location = new System.Drawing.Point(519, 56);
            this.dtpBuchungDatum_Bis.Name = "dtpBuchungDatum_Bis";
            this.dtpBuchungDatum_Bis.Size = new System.Drawing.Size(80, 20);
            this.dtpBuchungDatum_Bis.TabIndex = 37;
            // 
            // dtpBuchungDatumZeit_Von
            // 
            this.dtpBuchungDatumZeit_Von.CustomFormat = "";
            this.dtpBuchungDatumZeit_Von.Enabled = false;
            this.dtpBuchungDatumZeit_Von.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpBuchungDatumZeit_Von.Location = new System.Drawing.Point(608, 32);
            this.dtpBuchungDatumZeit_Von.Name = "dtpBuchungDatumZeit_Von";
            this.dtpBuchungDatumZeit_Von.ShowUpDown = true;
            this.dtpBuchungDatumZeit_Von.Size = new System.Drawing.Size(72, 20);
            this.dtpBuchungDatumZeit_Von.TabIndex = 33;
            // 
            // dtpBuchungDatum_Von
            // 
            this.dtpBuchungDatum_Von.CustomFormat = "";
            this.dtpBuchungDatum_Von.Enabled = false;
            this.dtpBuchungDatum_Von.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpBuchungDatum_Von.Location = new System.Drawing.Point(519, 32);
            this.dtpBuchungDatum_Von.Name = "dtpBuchungDatum_Von";
            this.dtpBuchungDatum_Von.Size = new System.Drawing.Size(80, 20);
            this.dtpBuchungDatum_Von.TabIndex = 36;
            // 
            // dtpVorgangDatumZeit_Bis
            // 
            this.dtpVorgangDatumZeit_Bis.Enabled = false;
            this.dtpVorgangDatumZeit_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpVorgangDatumZeit_Bis.Location = new System.Drawing.Point(399, 56);
            this.dtpVorgangDatumZeit_Bis.Name = "dtpVorgangDatumZeit_Bis";
            this.dtpVorgangDatumZeit_Bis.ShowUpDown = true;
            this.dtpVorgangDatumZeit_Bis.Size = new System.Drawing.Size(72, 20);
            this.dtpVorgangDatumZeit_Bis.TabIndex = 42;
            // 
            // dtpVorgangDatum_Bis
            // 
            this.dtpVorgangDatum_Bis.Enabled = false;
            this.dtpVorgangDatum_Bis.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpVorgangDatum_Bis.Location = new System.Drawing.Point(310, 56);
            this.dtpVorgangDatum_Bis.Name = "dtpVorgangDatum_Bis";
            this.dtpVorgangDatum_Bis.Size = new System.Drawing.Size(80, 20);
            this.dtpVorgangDatum_Bis.TabIndex = 39;
            // 
            // dtpVorgangDatumZeit_Von
            // 
            this.dtpVorgangDatumZeit_Von.CustomFormat = "";
            this.dtpVorgangDatumZeit_Von.Enabled = false;
            this.dtpVorgangDatumZeit_Von.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            this.dtpVorgangDatumZeit_Von.Location = new System.Drawing.Point(399, 32);
            this.dtpVorgangDatumZeit_Von.Name = "dtpVorgangDatumZeit_Von";
            this.dtpVorgangDatumZeit_Von.ShowUpDown = true;
            this.dtpVorgangDatumZeit_Von.Size = new System.Drawing.Size(72, 20);
            this.dtpVorgangDatumZeit_Von.TabIndex = 31;
            // 
            // dtpVorgangDatum_Von
            // 
            this.dtpVorgangDatum_Von.CustomFormat = "";
            this.dtpVorgangDatum_Von.Enabled = false;
            this.dtpVorgangDatum_Von.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpVorgangDatum_Von.Location = new System.Drawing.Point(310, 32);
            this.dtpVorgangDatum_Von.Name = "dtpVorgangDatum_Von";
            this.dtpVorgangDatum_Von.RightToLeftLayout = true;
            this.dtpVorgangDatum_Von.Size = new System.Drawing.Size(80, 20);
            this.dtpVorgangDatum_Von.TabIndex = 34;
            // 
            // chkImportDatum
            // 
            this.chkImportDatum.AutoSize = true;
            this.chkImportDatum.Location = new System.Drawing.Point(699, 12);
            this.chkImportDatum.Name = "chkImportDatum";
            this.chkImportDatum.Size = new System.Drawing.Size(195, 17);
            this.chkImportDatum.TabIndex = 43;
            this.chkImportDatum.Text = "Importdatum einschränken|117, 8, 6";
            this.chkImportDatum.UseVisualStyleBackColor = true;
            this.chkImportDatum.Click += new System.EventHandler(this.chkFilterCheckBox_Click);
            // 
            // chkBuchungDatum
            // 
            this.chkBuchungDatum.AutoSize = true;
            this.chkBuchungDatum.Location = new System.Drawing.Point(489, 12);
            this.chkBuchungDatum.Name = "chkBuchungDatum";
            this.chkBuchungDatum.Size = new System.Drawing.Size(214, 17);
            this.chkBuchungDatum.TabIndex = 44;
            this.chkBuchungDatum.Text = "Buchungsdatum einschränken|117, 8, 5";
            this.chkBuchungDatum.UseVisualStyleBackColor = true;
            this.chkBuchungDatum.Click += new System.EventHandler(this.chkFilterCheckBox_Click);
            // 
            // chkVorgangDatum
            // 
            this.chkVorgangDatum.AutoSize = true;
            this.chkVorgangDatum.Location = new System.Drawing.Point(280, 12);
            this.chkVorgangDatum.Name = "chkVorgangDatum";
            this.chkVorgangDatum.Size = new System.Drawing.Size(211, 17);
            this.chkVorgangDatum.TabIndex = 45;
            this.chkVorgangDatum.Text = "Vorgangsdatum einschränken|117, 8, 4";
            this.chkVorgangDatum.UseVisualStyleBackColor = true;
            this.chkVorgangDatum.Click += new System.EventHandler(this.chkFilterCheckBox_Click);
            // 
            // lblBuchungDatum_Bis
            // 
            this.lblBuchungDatum_Bis.AutoSize = true;
            this.lblBuchungDatum_Bis.Location = new System.Drawing.Point(486, 60);
            this.lblBuchungDatum_Bis.Name = "lblBuchungDatum_Bis";
            this.lblBuchungDatum_Bis.Size = new System.Drawing.Size(64, 13);
            this.lblBuchungDatum_Bis.TabIndex = 49;
            this.lblBuchungDatum_Bis.Text = "bis|117, 8, 8";
            // 
            // lblImportDatum_Bis
            // 
            this.lblImportDatum_Bis.AutoSize = true;
            this.lblImportDatum_Bis.Location = new System.Drawing.Point(695, 60);
            this.lblImportDatum_Bis.Name = "lblImportDatum_Bis";
            this.lblImportDatum_Bis.Size = new System.Drawing.Size(64, 13);
            this.lblImportDatum_Bis.TabIndex = 50;
            this.lblImportDatum_Bis.Text = "bis|117, 8, 8";
            // 
            // lblVorgangDatum_Bis
            // 
            this.lblVorgangDatum_Bis.AutoSize = true;
            this.lblVorgangDatum_Bis.Location = new System.Drawing.Point(277, 60);
            this.lblVorgangDatum_Bis.Name = "lblVorgangDatum_Bis";
            this.lblVorgangDatum_Bis.Size = new System.Drawing.Size(64, 13);
            this.lblVorgangDatum_Bis.TabIndex = 51;
            this.lblVorgangDatum_Bis.Text = "bis|117, 8, 8";
            // 
            // lblBuchungDatum_Von
            // 
            this.lblBuchungDatum_Von.AutoSize = true;
            this.lblBuchungDatum_Von.Location = new System.Drawing.Point(486, 36);
            this.lblBuchungDatum_Von.Name = "lblBuchungDatum_Von";
            this.lblBuchungDatum_Von.Size = new System.Drawing.Size(69, 13);
            this.lblBuchungDatum_Von.TabIndex = 46;
            this.lblBuchungDatum_Von.Text = "von|117, 8, 7";
            // 
            // lblImportDatum_Von
            // 
            this.lblImportDatum_Von.AutoSize = true;
            this.lblImportDatum_Von.Location = new System.Drawing.Point(695, 36);
            this.lblImportDatum_Von.Name = "lblImportDatum_Von";
            this.lblImportDatum_Von.Size = new System.Drawing.Size(69, 13);
            this.lblImportDatum_Von.TabIndex = 47;
            this.lblImportDatum_Von.Text = "von|117, 8, 7";
            // 
            // lblVorgangDatum_Von
            // 
            this.lblVorgangDatum_Von.AutoSize = true;
            this.lblVorgangDatum_Von.Location = new System.Drawing.Point(277, 36);
            this.lblVorgangDatum_Von.Name = "lblVorgangDatum_Von";
            this.lblVorgangDatum_Von.Size = new System.Drawing.Size(69, 13);
            this.lblVorgangDatum_Von.TabIndex = 48;
            this.lblVorgangDatum_Von.Text = "von|117, 8, 7";
            // 
            // btnFilterAendern
            // 
            this.btnFilterAendern.Location = new System.Drawing.Point(909, 32);
            this.btnFilterAendern.Name = "btnFilterAendern";
            this.btnFilterAendern.Size = new System.Drawing.Size(87, 46);
            this.btnFilterAendern.TabIndex = 52;
            this.btnFilterAendern.Text = "Filter-Einstellungen ändern|117, 7, 22";
            this.btnFilterAendern.Click += new System.EventHandler(this.btnFilterAendern_Click);
            // 
            // txtFilialauswahl
            // 
            this.txtFilialauswahl.Location = new System.Drawing.Point(142, 37);
            this.txtFilialauswahl.Name = "txtFilialauswahl";
            this.txtFilialauswahl.Size = new System.Drawing.Size(79, 20);
            this.txtFilialauswahl.TabIndex = 55;
            this.txtFilialauswahl.Visible = false;
            // 
            // btnFilialauswahl
            // 
            this.btnFilialauswahl.Location = new System.Drawing.Point(227, 35);
            this.btnFilialauswahl.Name = "btnFilialauswahl";
            this.btnFilialauswahl.Size = new System.Drawing.Size(35, 23);
            this.btnFilialauswahl.TabIndex = 54;
            this.btnFilialauswahl.Text = "...";
            this.btnFilialauswahl.UseVisualStyleBackColor = true;
            this.btnFilialauswahl.Visible = false;
            this.btnFilialauswahl.Click += new System.EventHandler(this.btnFilialauswahl_Click);
            // 
            // chkFilialauswahl
            // 
            this.chkFilialauswahl.AutoSize = true;
            this.chkFilialauswahl.Location = new System.Drawing.Point(130, 12);
            this.chkFilialauswahl.Name = "chkFilialauswahl";
            this.chkFilialauswahl.Size = new System.Drawing.Size(132, 17);
            this.chkFilialauswahl.TabIndex = 53;
            this.chkFilialauswahl.Text = "Filialauswahl:|117, 8, 9";
            this.chkFilialauswahl.UseVisualStyleBackColor = true;
            this.chkFilialauswahl.Click += new System.EventHandler(this.chkFilterCheckBox_Click);
            // 
            // btnEnde
            // 
            this.btnEnde.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEnde.Location = new System.Drawing.Point(912, 661);
            this.btnEnde.Name = "btnEnde";
            this.btnEnde.Size = new System.Drawing.Size(84, 23);
            this.btnEnde.TabIndex = 13;
            this.btnEnde.Text = "Ende|117, 7, 34";
            this.btnEnde.Click += new System.EventHandler(this.btnEnde_Click);
            // 
            // btnMDEImportBuchung
            // 
            this.btnMDEImportBuchung.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnMDEImportBuchung.Location = new System.Drawing.Point(158, 661);
            this.btnMDEImportBuchung.Name = "btnMDEImportBuchung";
            this.btnMDEImportBuchung.Size = new System.Drawing.Size(200, 23);
            this.btnMDEImportBuchung.TabIndex = 56;
            this.btnMDEImportBuchung.Text = "MDE-Daten importieren und buchen|117, 7, 29";
            this.btnMDEImportBuchung.Visible = false;
            this.btnMDEImportBuchung.Click += new System.EventHandler(this.btnMDEImportBuchung_Click);
            // 
            // btnMDEImport
            // 
            this.btnMDEImport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnMDEImport.Location = new System.Drawing.Point(16, 661);
            this.btnMDEImport.Name = "btnMDEImport";
            this.btnMDEImport.Size = new System.Drawing.Size(136, 23);
            this.btnMDEImport.TabIndex = 57;
            this.btnMDEImport.Text = "MDE-Daten importieren|117, 7, 28";
            this.btnMDEImport.Click += new System.EventHandler(this.btnMDEImport_Click);
            // 
            // aI_MainMenu1
            // 
            this.aI_MainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuDatei,
            this.menuItem1});
            // 
            // mnuDatei
            // 
            this.mnuDatei.Index = 0;
            this.mnuDatei.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuDatei_Beenden});
            this.mnuDatei.Text = "Datei|117, 7, 58";
            // 
            // mnuDatei_Beenden
            // 
            this.mnuDatei_Beenden.Index = 0;
            this.mnuDatei_Beenden.Text = "Beenden|117, 7, 59";
            // 
            // menuItem1
            // 
            this.menuItem1.Index = 1;
            this.menuItem1.Text = "Protokolle|117, 7, 5";
            // 
            // frmHISBackOfficeTool
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1008, 694);
            this.Controls.Add(this.btnMDEImport);
            this.Controls.Add(this.btnMDEImportBuchung);
            this.Controls.Add(this.btnEnde);
            this.Controls.Add(this.txtFilialauswahl);
            this.Controls.Add(this.btnFilialauswahl);
            this.Controls.Add(this.chkFilialauswahl);
            this.Controls.Add(this.btnFilterAendern);
            this.Controls.Add(this.dtpImportDatumZeit_Bis);
            this.Controls.Add(this.dtpImportDatum_Bis);
            this.Controls.Add(this.dtpImportDatumZeit_Von);
            this.Controls.Add(this.dtpImportDatum_Von);
            this.Controls.Add(this.dtpBuchungDatumZeit_Bis);
            this.Controls.Add(this.dtpBuchungDatum_Bis);
            this.Controls.Add(this.dtpBuchungDatumZeit_Von);
            this.Controls.Add(this.dtpBuchungDatum_Von);
            this.Controls.Add(this.dtpVorgangDatumZeit_Bis);
            this.Controls.Add(this.dtpVorgangDatum_Bis);
            this.Controls.Add(this.dtpVorgangDatumZeit_Von);
            this.Controls.Add(this.dtpVorgangDatum_Von);
            this.Controls.Add(this.chkImportDatum);
            this.Controls.Add(this.chkBuchungDatum);
            this.Controls.Add(this.chkVorgangDatum);
            this.Controls.Add(this.lblBuchungDatum_Bis);
            this.Controls.Add(this.lblImportDatum_Bis);
            this.Controls.Add(this.lblVorgangDatum_Bis);
            this.Controls.Add(this.lblBuchungDatum_Von);
            this.Controls.Add(this.lblImportDatum_Von);
            this.Controls.Add(this.lblVorgangDatum_Von);
            this.Controls.Add(this.aI_Label1);
            this.Controls.Add(this.chkStatusUngebucht);
            this.Controls.Add(this.chkStatusGebucht);
            this.Controls.Add(this.TabControl1);
            this.Menu = this.aI_MainMenu1;
            this.Name = "frmHISBackOfficeTool";
            this.Text = "HIS::BackOfficeTool - Filiale {0}|117, 7, 6";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Load += new System.EventHandler(this.frmHISBackOfficeTool_Load);
            this.TabControl1.ResumeLayout(false);
            this.tabVerkauf.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ugVK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsVK)).EndInit();
            this.tabWareneingang.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ugWE)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsWE)).EndInit();
            this.tabWarenverschiebung.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ugWV)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsWV)).EndInit();
            this.tabDokumente.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ugDokumente)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsDokumente)).EndInit();
            this.tabProtokolle.ResumeLayout(false);
            this.tabProtokolle.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugProtokolle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsProtokolle)).EndInit();
            this.tabProtokolleKassen.ResumeLayout(false);
            this.tabProtokolleKassen.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ugProtokolleKassen)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_udsProtokolleKassen)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
