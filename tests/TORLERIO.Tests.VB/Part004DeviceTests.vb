Imports System.IO
Imports System.Windows.Forms
Imports BARKOD_DATABASE
Imports DevExpress.XtraEditors
Imports TORLERIO_POS

' 004 AppYazarKasa: each export run from the device screen on stock and firms put into the database
' (PostgreSQL through the SQL Server stand-in: bash stubs/SqlServer/start; X display: xvfb-run -a).
<Collection("Veritabani")>
Public Class Part004DeviceTests
    Implements IDisposable

    Friend Const sBaglanti As String = "Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=TORLERIO;User ID=sa;Password=torlerio"
    Private ReadOnly sKok As String = Path.Combine(Path.GetTempPath(), "torlerio-kasa-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly ekran As New AppYazarKasa()
    Private ReadOnly sEskiDepo As String = KeyCode.sDepo

    Public Sub New()
        ' xUnit builds a new instance for each test, so this setup and Dispose run around every
        ' single test. The Turkish culture makes the screen format numbers with Turkish
        ' separators, as the expected "12,50" and "1.234,50 TL" texts show.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("tr-TR")
        ' Every drive or share path the screen writes is placed under this per-instance temporary
        ' root, for example "C" plus "\KASA" lands in sKok/C/KASA. Dispose deletes the whole tree.
        AppYazarKasa.sSurucu = sKok
        AppYazarKasa.sKomut = ""
        ' Both shared connection fields must point at the test database before the screen is
        ' shown, because the screen reads stock and firms through them.
        AppYazarKasa.connection = sBaglanti
        KeyCode.connection = sBaglanti
        KeyCode.sDepo = "D1"
        ' Any confirmation box the screen raises is answered Yes at once, so a modal question
        ' never stops a test run.
        XtraMessageBox.TestAnswer = Function(s) DialogResult.Yes
        ' Rows left over from an earlier, interrupted run are removed first, so the inserts below
        ' do not collide on their fixed ids.
        temizle()
        ' A weighed item with a 5-digit code, one with an EAN-13 over 1000 and one with an EAN-8.
        stok(9001001, "T004K1", "Elma Starking", "KG", "8", "40041", 12.5D)
        ' The price of 1234.5 is stored as "000123450" in the register files, that is hundredths
        ' padded to nine digits.
        stok(9001002, "T004K2", "Çay Rize", "ADET", "18", "8699004000017", 1234.5D)
        stok(9001003, "T004K3", "Su", "ADET", "8", "86904008", 2D)
        ' A second price of type '2' for the tea item, which the installment export shows as
        ' "0000130000" (1300.00 in hundredths, ten digits).
        calistir("INSERT INTO tbStokFiyati (nStokID, sFiyatTipi, lFiyat) VALUES (9001002, '2', 1300)")
        ' The device list reads tbStok without ORDER BY: SQL Server gives it in the order of its clustered key,
        ' PostgreSQL in the order the rows lie on disk, which moves as the tests delete and add rows.
        calistir("CLUSTER tbStok USING tbstok_pkey")
        ' The screen is shown because Button.PerformClick only raises Click when the button can be
        ' selected, and that needs a visible form.
        ekran.Show()
    End Sub

    ' The tests' own rows: stock codes T004K..., stock ids 9001001..., firms 900007 and 900012.
    Private Shared Sub temizle()
        ' The barcode, price and class rows of the test stock ids are deleted before the stock
        ' rows themselves.
        For Each sTablo In New String() {"tbStokBarkodu", "tbStokFiyati", "tbStokSinifi", "tbStok"}
            calistir("DELETE FROM " & sTablo & " WHERE nStokID BETWEEN 9001001 AND 9001003")
        Next
        ' Firm movements and contacts are deleted before the firm rows.
        For Each sTablo In New String() {"tbFirmaHareketi", "tbFirmaIletisimi", "tbFirma"}
            calistir("DELETE FROM " & sTablo & " WHERE nFirmaID IN (900007, 900012)")
        Next
        ' The whole sales table is emptied, not just the test rows, so satislar returns only the
        ' lines read in the current test.
        calistir("TRUNCATE BTBLINTERPOSSATIS")
    End Sub

    ''' <summary>
    ''' The screen is closed before the rows are removed. KeyCode.sDepo, the command path and the
    ''' message-box answer are shared static state, so they are restored for the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ekran.Close()
        temizle()
        KeyCode.sDepo = sEskiDepo
        AppYazarKasa.sKomut = ""
        XtraMessageBox.TestAnswer = Nothing
        If Directory.Exists(sKok) Then Directory.Delete(sKok, True)
    End Sub

    Friend Shared Sub calistir(ByVal sql As String, ByVal ParamArray degerler() As Object)
        Using baglanti As New SqlServer.OleDbConnection(sBaglanti)
            baglanti.Open()
            Dim komut As New SqlServer.OleDbCommand(sql, baglanti)
            For Each deger In degerler
                komut.Parameters.AddWithValue("@p", deger)
            Next
            komut.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub stok(ByVal nStokID As Integer, ByVal sKodu As String, ByVal sAciklama As String, ByVal sBirim As String, ByVal sKdv As String, ByVal sBarkod As String, ByVal lFiyat As Decimal)
        ' The same VAT type is written as both the sale and the purchase VAT type.
        calistir("INSERT INTO tbStok (nStokID, sKodu, sAciklama, nStokTipi, sBirimCinsi1, sKdvTipi, sAlisKdvTipi) VALUES (?, ?, ?, 0, ?, ?, ?)", nStokID, sKodu, sAciklama, sBirim, sKdv, sKdv)
        calistir("INSERT INTO tbStokBarkodu (nStokID, sBarkod, nKisim) VALUES (?, ?, 0)", nStokID, sBarkod)
        ' The price is stored as price type '1', the type that calistir_ekran enters on the
        ' screen.
        calistir("INSERT INTO tbStokFiyati (nStokID, sFiyatTipi, lFiyat) VALUES (?, '1', ?)", nStokID, lFiyat)
    End Sub

    ' Runs a job the way the screen does: choose it, fill the fields, press Çalıştır.
    Private Sub calistir_ekran(ByVal sCihaz As String, ByVal sFile As String, Optional ByVal sPath As String = "C")
        ' Setting the combo text selects the job. The following fields give the target drive, the
        ' file, price type 1, weighing prefix "27" and depot D1.
        ekran.cmb_cihaz.Text = sCihaz
        ekran.txt_sPath.Text = sPath
        ekran.txt_sFile.Text = sFile
        ekran.txt_sFiyatTipi.Text = "1"
        ekran.txt_sGramaj.Text = "27"
        ekran.txt_sDepo.Text = "D1"
        ' A search text set by the test itself (for example "T004K2" for the label test) is kept.
        ' Otherwise the filter "T004K" limits the export to the three test items.
        If ekran.txt_ara.Text = "" Then ekran.txt_ara.Text = "T004K"
        ekran.btn_Calistir.PerformClick()
        ' Every job run through this helper must finish with the completed status. A failed run
        ' stops the test here.
        Assert.Equal("İşlem Tamamlandı", ekran.lbl_durum.Text)
    End Sub

    Private Function oku(ByVal sYol As String) As String()
        ' Paths are relative to the temporary root, so "C/KASA/..." is the file the screen wrote
        ' for drive C.
        Return File.ReadAllLines(Path.Combine(sKok, sYol))
    End Function

    ' The class codes 5 to 7 of the weighed item go into REYON.DAT, GRUP.DAT and OZELKOD.DAT by PLU.
    <Fact>
    Public Sub INTER_WritesProductAndIndexFilesOnTheRegister()
        ' Only the weighed item gets a class row, so each of the three class files holds exactly
        ' one line for PLU 001001.
        calistir("INSERT INTO tbStokSinifi (nStokID, sSinifKodu5, sSinifKodu6, sSinifKodu7) VALUES (9001001, '12', '7', '345')")
        calistir_ekran("INTER", "\KASA")
        ' Each line is PLU, barcode padded to 20, upper-case name padded to 20 with Turkish
        ' letters folded, price in hundredths padded to 9, VAT type padded to 2, unit padded to 4,
        ' and E for the KG item or H otherwise. The 5-digit code 40041 gets the weighing prefix 27
        ' and becomes 2740041.
        Assert.Equal(New String() {
            "1001001" & "2740041".PadRight(20) & "ELMA STARKING".PadRight(20) & "000001250" & "08" & "KG  " & "E",
            "1001002" & "8699004000017".PadRight(20) & "CAY RIZE".PadRight(20) & "000123450" & "18" & "ADET" & "H",
            "1001003" & "86904008".PadRight(20) & "SU".PadRight(20) & "000000200" & "08" & "ADET" & "H"}, oku("C/KASA/posgenel/URUN.DAT"))
        ' The index is sorted by barcode text: "27..." comes before "869040..." and that before
        ' "869900...". Each entry points to that item's line in URUN.DAT: 1, 3 and 2.
        Assert.Equal(New String() {"2740041".PadRight(20) & "000001", "86904008".PadRight(20) & "000003", "8699004000017".PadRight(20) & "000002"}, oku("C/KASA/posgenel/BARKOD.IDX"))
        ' Each entry is the 6-digit PLU followed by its 1-based line number in URUN.DAT.
        Assert.Equal(New String() {"001001000001", "001002000002", "001003000003"}, oku("C/KASA/posgenel/PLUNO.IDX"))
        Assert.Equal("2740041,08,0000001250", oku("C/KASA/posgenel/TOPTAN.DAT")(0))
        ' Each class line is the PLU followed by its class code padded to four digits: 12 becomes
        ' 0012, 7 becomes 0007 and 345 becomes 0345.
        Assert.Equal({"0010010012"}, oku("C/KASA/posgenel/REYON.DAT"))
        Assert.Equal({"0010010007"}, oku("C/KASA/posgenel/GRUP.DAT"))
        Assert.Equal({"001001,0345"}, oku("C/KASA/posgenel/OZELKOD.DAT"))
        ' All three items were just added, so the changed-stock export writes the same lines as
        ' the full one. The barcode index still holds three entries, not six.
        calistir_ekran("INTER Değişen Stoklar", "\KASA")
        Assert.Equal(oku("C/KASA/posgenel/URUN.DAT"), oku("C/KASA/posgenel/TEKURUN.DAT"))
        Assert.Equal(3, oku("C/KASA/posgenel/BARKOD.IDX").Length)
        calistir_ekran("INTER Taksit", "\KASA")
        Assert.Equal(New String() {"001002,CAY RIZE            ,0000130000,01-01-2000 23:59:59,01"}, oku("C/KASA/posgenel/URUNTKST.DAT"))
    End Sub

    <Fact>
    Public Sub WINCOR_WritesProductMuadilAndPluFiles()
        ' Each product line has a fixed width of 417. The code is padded to 30, the name to 40,
        ' the unit is written twice, and the price in hundredths is right-aligned in 12 columns at
        ' offset 162.
        calistir_ekran("WINCOR", "\KASA")
        Dim urun = oku("C/KASA/WNPOS/urun.TXT")
        Assert.Equal(3, urun.Length)
        Assert.All(urun, Sub(s) Assert.Equal(417, s.Length))
        Assert.StartsWith("001002".PadRight(30) & "CAY RIZE".PadRight(40) & "ADETADET", urun(1))
        Assert.Equal("      123450", urun(1).Substring(162, 12))
        ' The alternate-barcode file follows the same barcode-text order as BARKOD.IDX, so the
        ' weighed item comes first and the tea item last.
        Assert.Equal(New String() {"001001".PadRight(30) & "2740041".PadRight(30), "001003".PadRight(30) & "86904008".PadRight(30), "001002".PadRight(30) & "8699004000017".PadRight(30)}, oku("C/KASA/WNPOS/muadil.TXT"))
        Assert.Equal("001001".PadRight(30) & "000001", oku("C/KASA/WNPOS/PLUNO.IDX")(0))
    End Sub

    <Fact>
    Public Sub ESCORT_WritesOneLinePerBarcodeAndItsIndexes()
        ' A share path such as "\\tsclient\D" is placed under sKok/tsclient/D. This layout adds a
        ' DATA folder and ends each product line with six zeros.
        calistir_ekran("ESCORT", "\KASA", "\\tsclient\D")
        Assert.Equal("1001002" & "8699004000017".PadRight(20) & "CAY RIZE".PadRight(20) & "000123450" & "18" & "ADET" & "H" & "000000", oku("tsclient/D/KASA/posgenel/DATA/URUN.DAT")(1))
        Assert.Equal("86904008".PadRight(20) & "000003", oku("tsclient/D/KASA/posgenel/DATA/BARKOD.IDX")(1))
        Assert.Equal(3, oku("tsclient/D/KASA/posgenel/DATA/PLUNO.IDX").Length)
    End Sub

    <Theory>
    <InlineData("CAS LP1", "1   " & vbTab & "ELMA STARKING               " & vbTab & "ELMA STARKING               " & vbTab & "1250    " & vbTab & "0  " & vbTab & "0   " & vbTab & "040041" & vbTab & "27" & vbTab & "0  " & vbTab)>
    <InlineData("Dibal", "0001" & vbTab & "ELMA STARKING               " & vbTab & "ELMA STARKING               " & vbTab & "00001250" & vbTab & "0  " & vbTab & "0   " & vbTab & "040041" & vbTab & "27" & vbTab & "0  " & vbTab)>
    <InlineData("CAS LP-15R", "   1ELMA STARKING                                           00012500  0   0400410 000")>
    <InlineData("Olivetti LP-15", "   1" & vbTab & "ELMA STARKING               " & vbTab & "ELMA STARKING               " & vbTab & "00001250" & vbTab & "  0" & vbTab & "   0" & vbTab & "040041" & vbTab & "00" & vbTab & "  0" & vbTab)>
    <InlineData("Ishida", "2740041000000  ELMA STARKING           00001250")>
    <InlineData("Toledo", "2740041000000  ELMA STARKING           00001250 40041")>
    <InlineData("Bizerba", "2740041000000  ELMA STARKING           00001250")>
    <InlineData("Avery Berkel", "9001001  :2740041        :ELMA STARKING                                     :       12,50")>
    <InlineData("Bizerba", "2740041000000  ELMA STARKING           00001250", "40041 ")>
    <InlineData("DIGI SM-80", "WHFA00001" & vbTab & "B1250" & vbTab & "C17" & vbTab & "E5" & vbTab & "F27400410000001" & vbTab & "G997" & vbTab & "H000" & vbTab & "K000" & vbTab & "Q7400" & vbTab)>
    Public Sub Scales_WriteTheWeighedItemInTheirLayout(ByVal sCihaz As String, ByVal sSatir As String, Optional ByVal sBarkod As String = "40041")
        ' A fixed-width barcode column gives the code with padding spaces.
        If sBarkod <> "40041" Then calistir("UPDATE tbStokBarkodu SET sBarkod = ? WHERE nStokID = 9001001", sBarkod)
        ' The default drive C is used, so every scale writes C/terazi/plu.txt. Only the first line
        ' is compared, and it is always the weighed item. The 1250 in the expected lines is the
        ' 12.50 price in hundredths.
        calistir_ekran(sCihaz, "\terazi\plu.txt")
        Dim satirlar = oku("C/terazi/plu.txt")
        Assert.Equal(sSatir, satirlar(0))
        ' Only this scale writes a second record for the same item and a transfer batch under
        ' C/SM80.
        If sCihaz = "DIGI SM-80" Then
            Assert.Equal("WHHA00001" & vbTab & "B1" & vbTab & "C7" & vbTab & "DELMA STARKING  " & vbTab, satirlar(1))
            Assert.Contains("FIS3D S3 02:01 terazi", File.ReadAllText(Path.Combine(sKok, "C/SM80/brkdtransfer.bat")))
        End If
    End Sub

    ' The firm exports list every firm by code; the tests' firms 0004C1/0004C2 are found in it by code.
    <Fact>
    Public Sub INTERCustomers_SkipAccountsAtTheirCreditLimitAndIndexTheRest()
        calistir("INSERT INTO tbFirma (nFirmaID, sKodu, sAciklama, sAdres1, sVergiDairesi, sVergiNo, nOzelIskontosu, lKrediLimiti, nVadeGun) VALUES (900007, '0004C1', 'Ali Veli Ltd', 'Atatürk Cad. 5', 'Kadıköy', '1234567890', 5, 0, 30)")
        ' The second firm has a credit limit of 100. The movement below puts 150 of debt on it, so
        ' the export must leave it out. The first firm has a limit of 0 and is still exported.
        calistir("INSERT INTO tbFirma (nFirmaID, sKodu, sAciklama, sAdres1, nOzelIskontosu, lKrediLimiti, nVadeGun) VALUES (900012, '0004C2', 'Ayşe Kaya', 'İnönü Sok. 3', 0, 100, 0)")
        calistir("INSERT INTO tbFirmaHareketi (nFirmaID, lBorcTutar, lAlacakTutar) VALUES (900012, 150, 0)")
        calistir_ekran("INTER Cariler", "\KASA")
        Dim cari = oku("C/KASA/posgenel/CARI.DAT").ToList()
        ' The firm list holds every firm in the database, so the test firm's line is located by
        ' its code. Adding 1 gives the 1-based line number that both index files refer to.
        Dim nSatir = cari.FindIndex(Function(x) x.Contains("0004C1")) + 1
        ' The line is "1" followed by the firm id, then code, name, address, tax office and tax
        ' number, each padded. Turkish letters are folded here. The "0530" is the discount 05
        ' followed by the 30 days of term.
        Assert.Equal("1900007" & "0004C1".PadRight(20) & "Ali Veli Ltd".PadRight(20) & "Ataturk Cad. 5".PadRight(60) & "Kadikoy".PadRight(15) & "1234567890".PadRight(15) & "0530" & "C".PadRight(20), cari(nSatir - 1))
        Assert.DoesNotContain(cari, Function(x) x.Contains("0004C2"))
        Assert.Contains("0004C1".PadRight(20) & nSatir.ToString("000000"), oku("C/KASA/posgenel/CARIKOD.IDX"))
        Assert.Contains("900007" & nSatir.ToString("000000"), oku("C/KASA/posgenel/CARINO.IDX"))
    End Sub

    <Fact>
    Public Sub OtherCustomerExports_WriteTheirFilesAndSambaPosRows()
        calistir("INSERT INTO tbFirma (nFirmaID, sKodu, sAciklama, sAdres1, nOzelIskontosu, lKrediLimiti, nVadeGun, dteKayitTarihi) VALUES (900007, '0004C1', 'Ali Veli Ltd', 'Atatürk Cad. 5', 5, 0, 30, '2026-12-01')")
        calistir("INSERT INTO tbFirmaHareketi (nFirmaID, lBorcTutar, lAlacakTutar) VALUES (900007, 1500, 250.5)")
        calistir("INSERT INTO tbFirmaIletisimi (nFirmaID, sIletisimAraci, sIletisimAdresi) VALUES (900007, 'Telefon', '2165550000')")
        ' This second layout writes each firm line at a fixed width of 161.
        calistir_ekran("INTER Cariler 2", "\KASA")
        Assert.All(oku("C/KASA/posgenel/CARI.DAT"), Sub(x) Assert.Equal(161, x.Length))
        calistir_ekran("WINCOR Cariler", "\KASA")
        ' This export writes into a folder named after the depot D1. Each firm line starts with
        ' "A" and the firm id padded to 20, which is why "A900007 " finds exactly one line.
        Dim wincor = oku("C/KASA/WNPOS/D1/cari.txt").Single(Function(x) x.StartsWith("A900007 "))
        Assert.Equal(400, wincor.Length)
        Assert.StartsWith("A" & "900007".PadRight(20) & "Ali Veli Ltd", wincor)
        calistir_ekran("Business Mobile Cariler", "\bm\cariler.csv")
        ' The balance is debt minus credit, 1500 - 250.5 = 1249.50, right-aligned in ten columns.
        Assert.Contains("0004C1".PadRight(20) & "," & "Ali Veli Ltd".PadRight(60) & ",   1249.50", oku("C/bm/cariler.csv"))
        calistir_ekran("Business Mobile Cariler", "\bm\cariler.csv", "\\tsclient\C")
        Assert.Contains("0004C1".PadRight(20) & "," & "Ali Veli Ltd".PadRight(60) & ",   1249.50", oku("tsclient/C/bm/cariler.csv"))
        ' The customer row is deleted first, so the later checks read the row that this export
        ' writes.
        Using baglanti As New SqlServer.OleDbConnection("Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=SambaData2;User ID=sa;Password=torlerio")
            baglanti.Open()
            Dim sil As New SqlServer.OleDbCommand("DELETE FROM Customers WHERE Id = 900007", baglanti)
            sil.ExecuteNonQuery()
            ' The file field carries a connection text for this job. The phone number comes from
            ' the firm contact row, and the address keeps its Turkish letters, unlike CARI.DAT.
            calistir_ekran("SambaPos Müşteriler", "Data Source=localhost")
            Assert.Equal("2165550000", New SqlServer.OleDbCommand("SELECT PhoneNumber FROM Customers WHERE Id = 900007", baglanti).ExecuteScalar())
            Assert.Equal("Atatürk Cad. 5", New SqlServer.OleDbCommand("SELECT Address FROM Customers WHERE Id = 900007", baglanti).ExecuteScalar())
        End Using
    End Sub

    ' A register file line: spaces with each field written at its 0-based column.
    Private Shared Function satir(ByVal nUzunluk As Integer, ByVal ParamArray alanlar() As Object) As String
        ' The arguments come in pairs of column and text. Each text overwrites the spaces starting
        ' at its column, so satir(40, 8, "01") gives 8 spaces, "01" and 30 more spaces. A field
        ' that runs past nUzunluk throws.
        Dim c As Char() = Space(nUzunluk).ToCharArray()
        For i As Integer = 0 To alanlar.Length - 1 Step 2
            CStr(alanlar(i + 1)).CopyTo(0, c, CInt(alanlar(i)), CStr(alanlar(i + 1)).Length)
        Next
        Return New String(c)
    End Function

    Private Sub oku_ekran(ByVal sCihaz As String, ByVal sDosya As String, ByVal sSatirlar As String(), Optional ByVal sKasa As String = "", Optional ByVal nIslem As String = "1")
        ' An empty file name means the job reads its own fixed files. The lines may then be
        ' Nothing, because nothing is written.
        If sDosya <> "" Then File.WriteAllLines(AppYazarKasa.yol(sDosya), sSatirlar)
        ' AppYazarKasa.yol gives the local place of a Windows path, and both this helper and the
        ' screen use it.
        ekran.txt_dosya.Text = AppYazarKasa.yol(sDosya)
        ekran.txt_sKasa.Text = sKasa
        ekran.txt_nIslem.Text = nIslem
        calistir_ekran(sCihaz, "")
    End Sub

    ' TUR|STOKKODU|TUTAR|ODEMETUTARI|FISTOPLAMI|KASIYER of the saved lines, in the order saved.
    Private Shared Function satislar() As List(Of String)
        Dim liste As New List(Of String)
        Using baglanti As New SqlServer.OleDbConnection(sBaglanti)
            baglanti.Open()
            Dim okuyucu = New SqlServer.OleDbCommand("SELECT TUR, STOKKODU, TUTAR, ODEMETUTARI, FISTOPLAMI, KASIYER FROM BTBLINTERPOSSATIS ORDER BY IND", baglanti).ExecuteReader()
            While okuyucu.Read()
                ' A null cashier formats as an empty field. The amounts use a point and two
                ' decimals, whatever the thread culture.
                liste.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0}|{1}|{2:0.00}|{3:0.00}|{4:0.00}|{5}", okuyucu(0), okuyucu(1), okuyucu(2), okuyucu(3), okuyucu(4), okuyucu(5)))
            End While
        End Using
        Return liste
    End Function

    ' An ESCORT receipt of today (amounts in hundredths) discounted in full, read with nIslem 2;
    ' a line with no type is skipped.
    Private Sub escort_fisi_oku()
        ' The escaped slashes keep "/" in the date. Under the tr-TR culture set in the
        ' constructor, a plain "/" would be written as the Turkish date separator.
        oku_ekran("ESCORT Satış Oku", "C:\satis\escort.txt", New String() {
            satir(40, 8, "01", 15, "001", 23, "0042", 28, "000123"),
            satir(40, 8, "03", 15, Today.ToString("dd\/MM\/yyyy"), 28, "14:30:00"),
            satir(40, 8, "22", 15, "0007"),
            satir(40, 15, "SATIR TIPI YOK"),
            satir(40, 8, "04", 15, "000002", 21, "001002", 28, "01", 30, "0000002500"),
            satir(40, 8, "04", 15, "000001", 21, "001003", 28, "01", 30, "0000000200"),
            satir(40, 8, "06", 15, "IND", 25, "--", 30, "0000002700"),
            satir(40, 8, "08", 30, "0000002700"),
            satir(40, 8, "10", 25, "01", 30, "0000002700"),
            satir(40, 8, "30", 30, "0000002700")}, "", "2")
    End Sub

    <Fact>
    Public Sub ESCORTSales_SavesLinesPaymentAndReceiptTotal()
        escort_fisi_oku()
        Assert.Equal(New String() {"3|1002|25.00|0.00|27.00|0007", "3|1003|2.00|0.00|27.00|0007", "10|0|0.00|27.00|27.00|0007", "30|0|0.00|0.00|27.00|0007"}, satislar())
    End Sub

    <Fact>
    Public Sub SiemensAndNCRSales_SaveLinesAndCloseEachReceipt()
        ' The trailing empty line must be skipped. This receipt has one item of 25.00, so it is
        ' closed by a payment row of 25.00 (type 9) and a closing row (type 11).
        oku_ekran("Siemens Satış Oku", "C:\satis\siemens.txt", New String() {
            satir(140, 0, "00001", 5, "202612150905", 17, "000077", 35, "001002", 51, "000000002", 60, "000000002500", 72, "00000", 135, "001", 139, "1"), ""})
        ' Both lines share receipt 0088, so they are saved as one receipt of 2.00 + 25.00 = 27.00,
        ' with a single payment and closing row.
        oku_ekran("NCR Satış Oku", "C:\satis\ncr.txt", New String() {
            satir(78, 5, "001", 9, "261215", 16, "1005", 23, "0088", 32, "S", 43, "86904008", 59, "+", 60, "00010000", 69, "000000200"),
            satir(78, 5, "001", 9, "261215", 16, "1006", 23, "0088", 32, "S", 43, "8699004000017", 59, "+", 60, "00020010", 69, "000002500")})
        ' A file opening with a header line, and a six-character code that starts like a weighed item.
        calistir("INSERT INTO tbStokBarkodu (nStokID, sBarkod, nKisim) VALUES (9001003, '270008', 0)")
        ' The expected 1003/2.00 rows show that the header line is skipped and that 270008 is
        ' found through the barcode row added above.
        oku_ekran("NCR Satış Oku", "C:\satis\ncr2.txt", New String() {satir(78, 0, "NCR 3570 SATIS RAPORU"),
            satir(78, 5, "001", 9, "261215", 16, "1010", 23, "0089", 32, "S", 43, "270008", 59, "+", 60, "00010000", 69, "000000200")})
        Assert.Equal(New String() {"3|1002|25.00|0.00|0.00|", "9|0|0.00|25.00|25.00|", "11|0|0.00|0.00|25.00|",
                                   "3|1003|2.00|0.00|0.00|", "3|1002|25.00|0.00|0.00|", "9|0|0.00|27.00|27.00|", "11|0|0.00|0.00|27.00|",
                                   "3|1003|2.00|0.00|0.00|", "9|0|0.00|2.00|2.00|", "11|0|0.00|0.00|2.00|"}, satislar())
    End Sub

    <Fact>
    Public Sub SHARPAndHUGINEndOfDay_ReadTheEanFiles()
        ' One EAN line serves both end-of-day jobs. Each one saves the tea item at 25.00, followed
        ' by its own payment row and closing row.
        Dim sEan = satir(82, 0, "08699004000017", 15, "01", 44, "CAY RIZE", 62, "00000025", 70, "00", 72, "00012", 77, "500")
        File.WriteAllLines(AppYazarKasa.yol("C:\persis\EanSatis3.txt"), New String() {sEan})
        File.WriteAllLines(AppYazarKasa.yol("C:\HuginAlpha\EanSatis.txt"), New String() {sEan})
        ' No input file is given: each job reads its fixed file written above, and the register
        ' number "3" is entered on the screen.
        oku_ekran("SHARP Gün Sonu", "", Nothing, "3")
        oku_ekran("HUGIN Gün Sonu", "", Nothing, "3")
        Dim sSatis = "3|1002|25.00|0.00|0.00|"
        Assert.Equal(New String() {sSatis, "9|0|0.00|25.00|25.00|", "11|0|0.00|0.00|25.00|", sSatis, "9|0|0.00|25.00|25.00|", "11|0|0.00|0.00|25.00|"}, satislar())
    End Sub

    <Fact>
    Public Sub TurnoverReports_ShowTheSavedSalesGrouped()
        escort_fisi_oku()
        Dim sonuc As New Dictionary(Of String, String)
        For Each sRapor In New String() {"Saatlik Ciro", "Kasiyer Ciro", "KDV Ciro"}
            ' The day dialog is modal: a timer picks the day of the sale in it and presses Tamam.
            Dim zamanlayici As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler zamanlayici.Tick, Sub()
                                             For Each f As Form In Application.OpenForms
                                                 Dim ara = TryCast(f, frmkasaara)
                                                 If ara Is Nothing Then Continue For
                                                 zamanlayici.Stop()
                                                 ara.dte_ilk.Value = Today
                                                 ara.dte_son.Value = Today
                                                 ara.btn_tamam.PerformClick()
                                                 Exit For
                                             Next
                                         End Sub
            zamanlayici.Start()
            calistir_ekran(sRapor, "")
            ' The report form opened last is the one just produced by this run.
            Dim rapor = Application.OpenForms.OfType(Of frmrptpos)().Last()
            sonuc(sRapor) = String.Join(";", CType(rapor.GridControl1.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) String.Format(Globalization.CultureInfo.InvariantCulture, "{0}={1}/{2:0.00}", r(0), r(1), r(2))))
            rapor.Close()
        Next
        ' Hour 14 comes from the 14:30:00 receipt time, and the two item lines total 27.00.
        Assert.Equal("14=2/27.00", sonuc("Saatlik Ciro"))
        Assert.Equal("0007=2/27.00", sonuc("Kasiyer Ciro"))
        Assert.Equal("1.0000=1/2.00;2.0000=1/25.00", sonuc("KDV Ciro"))
        ' The register number selects which register's turnover is shown, here one receipt of
        ' 27.00.
        ekran.txt_sKasa.Text = "001"
        calistir_ekran("INTER Ciro", "")
        Dim ciro = Application.OpenForms.OfType(Of frmposciro)().Last()
        Assert.Equal("001|1|27.00", String.Format(Globalization.CultureInfo.InvariantCulture, "{0}|{1}|{2:0.00}", ciro.DataSet1.Tables("POS").Rows(0).ItemArray))
        ciro.Close()
    End Sub

    <Fact>
    Public Sub ZebraLabels_WriteTheLabelFileAndThePrintBatch()
        ekran.txt_ara.Text = "T004K2"
        ' A quantity of 3 becomes the ^PQ3 print count, and the port name is used in the copy
        ' command of the batch.
        ekran.txt_miktar.Text = "3"
        ekran.txt_port.Text = "LPT1"
        ' The print batch starts through the cmd.exe stand-in of the repository (stubs/cmd/cmd).
        Dim sKlasor = AppDomain.CurrentDomain.BaseDirectory
        ' The search walks up the parent folders from the test binaries until the repository's cmd
        ' script is found.
        Do Until File.Exists(Path.Combine(sKlasor, "stubs/cmd/cmd"))
            sKlasor = Path.GetDirectoryName(sKlasor.TrimEnd("/"c))
        Loop
        ' The screen runs its batch through this command. Dispose clears it again.
        AppYazarKasa.sKomut = Path.Combine(sKlasor, "stubs/cmd/cmd")
        calistir_ekran("Zebra Ürün Etiketi", "")
        ' The price is printed with Turkish separators, and the EAN-13 is printed as a barcode
        ' field.
        Assert.Equal(New String() {"^XA", "^FO20,60^A0N,30,30^FDCAY RIZE^FS", "^FO20,100^BEN,70,Y,N^FD8699004000017^FS", "^FO20,210^A0N,40,40^FD1.234,50 TL^FS", "^PQ3", "^XZ"},
                     File.ReadAllLines(AppYazarKasa.yol("c:\Formlar\database\etiket.prn")))
        Assert.Contains("copy c:\Formlar\database\etiket.prn LPT1", File.ReadAllText(AppYazarKasa.yol("c:\Formlar\database\zebra.bat")))
        ' The batch ran: the labels went to the port, a file on this machine.
        Assert.Equal(File.ReadAllText(AppYazarKasa.yol("c:\Formlar\database\etiket.prn")), File.ReadAllText(Path.Combine(sKok, "C/LPT1")))
    End Sub

End Class
