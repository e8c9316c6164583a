/*
 * Runs each carrier client in NorveTor against the carrier servers that CarrierHost starts on
 * fixed local ports, and checks labels, reprints, cancellations and error answers. CarrierFixture
 * is created once per test class: it starts the host, accepts loopback certificates for the whole
 * process and gives every test one shared temp folder for label files. Each test calls a client's
 * static or instance method, then checks the returned resultStructure (isOK, Value, Value2,
 * StatusCode, StatusText) and, where a label is expected, the PDF written to disk. Some tests
 * chain calls on one shipment number, so their order inside the test matters: create first, then
 * reprint or export, then delete twice.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using CarrierServers;
using NorveTor;
using NorveTor.DPDCloudService;
using Xunit;

namespace HIS.Tests.NorveTorClients
{
    /// <summary>
    /// Starts the carrier stand-ins on the ports NorveTor's endpoint configuration names (or uses
    /// ones already running there) and trusts their loopback certificate. The ports stay fixed:
    /// Mono reads the configuration once and does not refresh it.
    /// </summary>
    public class CarrierFixture : IDisposable
    {
        public readonly CarrierHost Host;
        /// <summary>
        /// The folder name is unique per fixture because the "N" format gives 32 hex digits with no
        /// hyphens, so parallel or leftover runs never share it; every test in the class writes its
        /// labels here.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "norvetor-" + Guid.NewGuid().ToString("N"));

        public CarrierFixture()
        {
            Directory.CreateDirectory(Dir);
            // The callback is process-wide and replaces any earlier one. It returns true only when
            // the sender is an HttpWebRequest to a loopback address, so a certificate from any
            // other host is rejected whatever its validation errors.
            ServicePointManager.ServerCertificateValidationCallback = (s, cert, chain, err) => s is HttpWebRequest r && r.RequestUri.IsLoopback;
            // A host another test class just disposed may hold the ports a moment longer.
            for (int i = 0; Host == null && i < 20; i++)
            {
                // Up to 20 tries with 500 ms between them, so about 10 seconds of waiting at most.
                // If every try throws SocketException, Host stays null and Dispose skips it
                // through the null-conditional call.
                try { Host = new CarrierHost(); }
                catch (SocketException) { System.Threading.Thread.Sleep(500); }
            }
        }

        public void Dispose()
        {
            Host?.Dispose();
            // Any failure to delete the folder, such as a file still open, is ignored so that
            // disposal itself does not fail.
            try { Directory.Delete(Dir, true); } catch { }
        }
    }

    /// <summary>
    /// xUnit builds one CarrierFixture for all tests here and a fresh instance of this class per
    /// test, so m_dir is shared while nothing else is.
    /// </summary>
    public class CarrierClientTests : IClassFixture<CarrierFixture>
    {
        readonly string m_dir;
        public CarrierClientTests(CarrierFixture f) { m_dir = f.Dir; }

        /// <summary>
        /// Every address gets the same first name and e-mail. LKZ "AT" gives the alpha-3 code "AUT"
        /// and any other country code gives "DEU". By default the type is a receiver address with
        /// an empty AdressID.
        /// </summary>
        static Adresse Adr(string firma, string name, string strasse, string nr, string plz, string ort, string lkz, AdressTypEnum typ = AdressTypEnum.Empfängeradresse, string id = "")
            => new Adresse { Firma = firma, Vorname = "Anna", Name = name, Strasse = strasse, Hausnummer = nr, PLZ = plz, Ort = ort, LKZ = lkz, LandesISOCodeAlpha3 = lkz == "AT" ? "AUT" : "DEU", AdressTyp = typ, AdressID = id, EmailAdresse = "anna@example.org" };

        static readonly Adresse Sender = Adr("Versand GmbH", "Lager", "Hafenstr.", "3", "20457", "Hamburg", "DE");

        /// <summary>
        /// ISO-8859-1 maps each byte to exactly one char, so any file decodes without loss. The
        /// checks then find only text stored uncompressed in the PDF, and the file must begin with
        /// the "%PDF-" header.
        /// </summary>
        void AssertPdf(string path, params string[] contains)
        {
            Assert.True(File.Exists(path), "label missing: " + path);
            string text = Encoding.GetEncoding("ISO-8859-1").GetString(File.ReadAllBytes(path));
            Assert.StartsWith("%PDF-", text);
            foreach (string c in contains) Assert.Contains(c, text);
        }

        [Fact]
        public void Dhl_CreateCashOnDelivery_Reprint_Cancel()
        {
            // isNachname set to true marks the shipment as cash on delivery and supplies the
            // account the amount is paid into.
            var bank = new BankverbindungNachnahme { isNachname = true, Kontoinhaber = "Versand GmbH", IBAN = "DE02120300000000202051" };
            resultStructure r = DHLShipping3X.StartShipmentOrderRequest("2222222222", "V01PAK", "01", "user", "pw", "",
                Sender, Adr("", "Meier", "Lindenweg", "7", "50667", "Köln", "DE"), 2, 30, 20, 10, "Bestellung 4711",
                m_dir, NachnahmeBank: bank);
            Assert.True(r.isOK, r.StatusText);
            // With no label name passed, the label file is named after the returned shipment
            // number plus ".pdf". It must show the receiver's name, the postcode and the date two
            // days after today written as yyyy-MM-dd.
            AssertPdf(Path.Combine(m_dir, r.Value + ".pdf"), "Anna Meier", "50667", DateTime.Today.AddDays(2).ToString("yyyy-MM-dd"));

            // 011 reprints through the v2.2 client.
            resultStructure l = DHLShipping.StartShipmentLabelRequest("user", "pw", r.Value, m_dir, "reprint.pdf");
            Assert.True(l.isOK, l.StatusText);
            AssertPdf(Path.Combine(m_dir, "reprint.pdf"), "Anna Meier");
            // The export document tells whether it was saved.
            Assert.True(DHLShipping3X.StartShipmentGetExportDocRequest("user", "pw", r.Value, Path.Combine(m_dir, "export.pdf")).isOK);
            AssertPdf(Path.Combine(m_dir, "export.pdf"), "Anna Meier");
            // The folder "fehlt" is never created under m_dir, so writing there fails and the call
            // must report isOK false.
            Assert.False(DHLShipping3X.StartShipmentGetExportDocRequest("user", "pw", r.Value, Path.Combine(m_dir, "fehlt", "export.pdf")).isOK);
            // A label the 3.x client cannot save (its folder is missing) is not reported as saved.
            Assert.False(DHLShipping3X.StartShipmentLabelRequest("user", "pw", r.Value, Path.Combine(m_dir, "fehlt"), "label.pdf").isOK);

            // The first delete of the shipment number succeeds. Repeating it for the same number
            // is refused with StatusCode 2000.
            Assert.True(DHLShipping3X.StartShipmentDeleteRequest("user", "pw", r.Value).isOK);
            resultStructure again = DHLShipping3X.StartShipmentDeleteRequest("user", "pw", r.Value);
            Assert.False(again.isOK);
            Assert.Equal(2000, again.StatusCode);
        }

        /// <summary>Labels the 3.x client cannot save give their connection back, so later DHL calls still go through.</summary>
        [Fact]
        public void Dhl_UnsavedLabels_LeaveTheServiceReachable()
        {
            resultStructure r = DHLShipping3X.StartShipmentOrderRequest("2222222222", "V01PAK", "01", "user", "pw", "",
                Sender, Adr("", "Meier", "Lindenweg", "7", "50667", "Köln", "DE"), 1, 30, 20, 10, "", m_dir, "unsaved.pdf");
            Assert.True(r.isOK, r.StatusText);
            // Two failed saves in a row come before the check that the service is still reachable.
            for (int i = 0; i < 2; i++)
                Assert.False(DHLShipping3X.StartShipmentLabelRequest("user", "pw", r.Value, Path.Combine(m_dir, "fehlt"), "label.pdf").isOK);
            // The third request runs on a task so that a hang shows up as a failed 20-second wait
            // instead of blocking the test run.
            var again = System.Threading.Tasks.Task.Run(() => DHLShipping3X.StartShipmentLabelRequest("user", "pw", r.Value, m_dir, "again.pdf"));
            Assert.True(again.Wait(TimeSpan.FromSeconds(20)), "the DHL service is no longer reachable");
            Assert.True(again.Result.isOK, again.Result.StatusText);
        }

        [Fact]
        public void Dhl_ParcelShopReceiver_GetsLabel()
        {
            // A Parcelshop receiver carries its AdressID "471", which must appear on the label.
            resultStructure r = DHLShipping3X.StartShipmentOrderRequest("2222222222", "V01PAK", "01", "user", "pw", "",
                Sender, Adr("", "Meier", "Ringstr.", "1", "50667", "Köln", "DE", AdressTypEnum.Parcelshop, "471"), 1, 30, 20, 10, "",
                m_dir, "shop.pdf");
            Assert.True(r.isOK, r.StatusText);
            AssertPdf(Path.Combine(m_dir, "shop.pdf"), "471");
        }

        [Fact]
        public void DhlRetoure_CreatesReturnLabel()
        {
            string file = Path.Combine(m_dir, "ret.pdf");
            // The label goes straight to the given file path. r.Value must hold a non-empty result
            // next to it.
            resultStructure r = new DHLRetoure().DHLRetoureReturn("app", "pw", "user", "pw", "deu", Adr("", "Meier", "Lindenweg", "7", "50667", "Köln", "DE"), 2, "R-4711", file);
            Assert.True(r.isOK, r.StatusText);
            Assert.False(string.IsNullOrEmpty(r.Value));
            AssertPdf(file, "Anna Meier");
        }

        /// <summary>
        /// With erstellen the order is created and a label written. With pruefen the call still
        /// succeeds, but Value stays empty and no file appears.
        /// </summary>
        [Theory]
        [InlineData(OrderActionType.erstellen, true)]
        [InlineData(OrderActionType.pruefen, false)]
        public void Dpd_CreateOrCheck(OrderActionType action, bool labelWritten)
        {
            var login = new DPDZugangsdaten { BenutzerNummer = 4711 };
            resultStructure r = DPDShipping.StartShipmentOrderRequest(ShipServiceType.Classic_COD, login,
                Adr("", "Meier", "Lindenweg", "7", "50667", "Köln", "DE"), "Bestellung 4711", "R-1", 0, m_dir, "dpd" + action,
                LabelSize: LabelSizeType.Label_A6, NachnahmeBetrag: 12.5m, ActionType: action);
            Assert.True(r.isOK, r.StatusText);
            Assert.Equal(labelWritten, !string.IsNullOrEmpty(r.Value));
            // The file name is "dpd" plus the enum name, for example dpderstellen.pdf. "PDF_A6"
            // shows that the requested A6 size reached the label.
            if (labelWritten) AssertPdf(Path.Combine(m_dir, "dpd" + action + ".pdf"), "Anna Meier", "PDF_A6");
            else Assert.False(File.Exists(Path.Combine(m_dir, "dpd" + action + ".pdf")));
        }

        /// <summary>A reference longer than 35 characters is split so that Reference1 fits DPD's field.</summary>
        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void Dpd_LongReference_IsAccepted(bool shipmentService)
        {
            // This reference is 48 characters long, 13 more than the 35 the summary names.
            const string referenz = "Bestellung 4711 vom 05.03.2024 Kundin Anna Meier";
            var login = new DPDZugangsdaten { BenutzerNummer = 4711 };
            Adresse empf = Adr("", "Meier", "Lindenweg", "7", "50667", "Köln", "DE");
            // Both DPD clients, DPDShipmentService and DPDShipping, get the same reference.
            resultStructure r = shipmentService
                ? DPDShipmentService.StartShipmentOrderRequest(ShipServiceType.Classic, login, empf, referenz, "R-2", 0, m_dir, "dpdref2")
                : DPDShipping.StartShipmentOrderRequest(ShipServiceType.Classic, login, empf, referenz, "R-2", 0, m_dir, "dpdref1");
            Assert.True(r.isOK, r.StatusText);
        }

        /// <summary>With the default empty label path the label goes to the current folder, as DHL's and Post.at's do, not to the root.</summary>
        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void Dpd_EmptyLabelPath_SavesInCurrentFolder(bool shipmentService)
        {
            // A GUID in the name keeps this file from clashing with others. GetFullPath resolves
            // it against the current working directory, where the label is expected.
            string name = "dpdleer" + Guid.NewGuid().ToString("N");
            string file = Path.GetFullPath(name + ".pdf");
            var login = new DPDZugangsdaten { BenutzerNummer = 4711 };
            Adresse empf = Adr("", "Meier", "Lindenweg", "7", "50667", "Köln", "DE");
            try
            {
                resultStructure r = shipmentService
                    ? DPDShipmentService.StartShipmentOrderRequest(ShipServiceType.Classic, login, empf, "", "R-3", 0, PDFLabelName: name)
                    : DPDShipping.StartShipmentOrderRequest(ShipServiceType.Classic, login, empf, "", "R-3", 0, PDFLabelName: name);
                Assert.True(r.isOK, r.StatusText);
                AssertPdf(file, "Anna Meier");
            }
            finally
            {
                // Both places are cleaned: the current folder and the drive root the summary rules
                // out. File.Delete raises no error when a file does not exist.
                File.Delete(file);
                File.Delete(Path.Combine(Path.GetPathRoot(file), name + ".pdf"));
            }
        }

        /// <summary>
        /// Builds a storeOrders call through the 4.4 client for the given receiver. Only the token
        /// varies between callers, and an empty token makes the login fail.
        /// </summary>
        static resultStructure Dpd44(string token, Adresse empf)
        {
            var auth = new global::NorveTor.DPDShipmentServiceV4_4.authentication { delisId = "delis", authToken = token, messageLanguage = "de_DE" };
            return DPDShipmentService.StartShipmentOrderRequest(auth, "0163", global::NorveTor.DPDShipmentServiceV4_4.generalShipmentDataProduct.CL,
                global::NorveTor.DPDShipmentServiceV4_4.printOptionPaperFormat.Lbl_Format_A6, global::NorveTor.DPDShipmentServiceV4_4.startPosition.UpperLeft,
                "R-1", null, 1234, Sender, empf);
        }

        /// <summary>The 4.4 storeOrders call reports its outcome (it returned null before) and the parcel number.</summary>
        [Theory]
        [InlineData("token", true)]
        [InlineData("", false)]
        public void Dpd44_StoreOrder_ReportsOutcome(string token, bool ok)
        {
            resultStructure r = Dpd44(token, Adr("", "Meier", "Lindenweg", "7", "50667", "Köln", "DE"));
            Assert.Equal(ok, r.isOK);
            // A failed login names LOGIN_8 in StatusText. A stored order returns a parcel number
            // of exactly 14 digits.
            if (!ok) Assert.Contains("LOGIN_8", r.StatusText);
            else Assert.Matches("^[0-9]{14}$", r.Value);
        }

        [Fact]
        public void PostAT_CreateWithReturn_Cancel()
        {
            // The same Guid goes to the create call and to both cancel calls.
            Guid ou = Guid.NewGuid();
            resultStructure r = PostATShipping.StartShipmentOrderRequest(4711, 1, ou, "10", Adr("Versand GmbH", "Lager", "Ring", "1", "1010", "Wien", "AT"),
                Adr("", "Huber", "Gasse", "2", "8010", "Graz", "AT"), 2.5m, 20, 15, 15, "100x150", "2xA5inA4", m_dir, "at.pdf", "atret.pdf",
                "Bestellung: 1", "Rechnung: 2", true, true);
            Assert.True(r.isOK, r.StatusText);
            // The call returns two numbers in Value and Value2, and they must differ. The label
            // goes to at.pdf and the second file, atret.pdf, must carry "RETOURE".
            Assert.NotEqual(r.Value, r.Value2);
            AssertPdf(Path.Combine(m_dir, "at.pdf"), "Anna Huber", "8010");
            AssertPdf(Path.Combine(m_dir, "atret.pdf"), "RETOURE");

            // The first cancel succeeds. Cancelling the same number again answers with 404.
            Assert.True(PostATShipping.CancelShipment(4711, 1, ou, r.Value).isOK);
            resultStructure again = PostATShipping.CancelShipment(4711, 1, ou, r.Value);
            Assert.False(again.isOK);
            Assert.Equal(404, again.StatusCode);
        }

        /// <summary>A receiver without postcode comes back with the carrier's error structure.</summary>
        [Theory]
        [InlineData("DHL")]
        [InlineData("DHLRetoure")]
        [InlineData("DPD")]
        [InlineData("DPD44")]
        [InlineData("PostAT")]
        public void InvalidAddress_AnsweredWithCarrierError(string carrier)
        {
            // Only the postcode is empty, so each error below is caused by that field alone.
            Adresse bad = Adr("", "Meier", "Lindenweg", "7", "", "Köln", "DE");
            resultStructure r;
            switch (carrier)
            {
                case "DHL":
                    r = DHLShipping3X.StartShipmentOrderRequest("2222222222", "V01PAK", "01", "user", "pw", "", Sender, bad, 1, 30, 20, 10, "", m_dir);
                    Assert.Equal(1101, r.StatusCode);
                    break;
                case "DHLRetoure":
                    r = new DHLRetoure().DHLRetoureReturn("app", "pw", "user", "pw", "deu", bad, 1, "", null);
                    Assert.Equal(400, r.StatusCode);
                    break;
                case "DPD":
                    // The empty DPDZugangsdaten has no BenutzerNummer. The expected error is still
                    // the postcode code, found in Value rather than in StatusCode.
                    r = DPDShipping.StartShipmentOrderRequest(ShipServiceType.Classic, new DPDZugangsdaten(), bad, "", "", 0, m_dir);
                    Assert.Equal("INVALID_ZIPCODE", r.Value);
                    break;
                case "DPD44":
                    r = Dpd44("token", bad);
                    Assert.Equal("COMMON_7", r.Value);
                    break;
                default:
                    r = PostATShipping.StartShipmentOrderRequest(4711, 1, Guid.NewGuid(), "10", Sender, bad, 1m, 20, 15, 15, "100x150", "A4", m_dir, "bad.pdf", "", "", "", false, false);
                    Assert.Equal(210, r.StatusCode);
                    break;
            }
            Assert.False(r.isOK);
            // StatusText is joined with every StatusMessage entry, and a null array counts as
            // empty. The check passes if either one carries any text.
            Assert.False(string.IsNullOrEmpty(r.StatusText + string.Concat(r.StatusMessage ?? new string[0])));
        }
    }
}
