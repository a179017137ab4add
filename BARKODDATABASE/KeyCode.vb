Imports System.Data.OleDb

' Ortak ayarlar ve yardımcılar: dil, çalışma tarihi, depo, satıcı, fiyat tipleri, kayıt sınırı,
' yetki kontrolü ve sorgu yardımcıları. Program açılışta ayarlarından doldurur.
Public Module KeyCode

    ' Ana veritabanının OLE DB bağlantı cümlesi, firma ve dönem numarası, kullanıcı
    Public connection As String = ""
    Public firmano As Object = 0
    Public donemno As Object = 0
    Public kullanici As String = ""

    ' Dil: metinler Türkçe yazılıdır
    Public sDil As String = "TR"

    Public dteSistemTarihi As Date = Today
    Public sDepo As String = ""
    Public sSaticiRumuzu As String = ""
    Public sStokSinirla As String = ""
    ' 0: listeler kendi sınırını (TOP 1000) kullanır
    Public nKayitSinir As Integer = 0
    Public nFontSize As Single = 0

    ' Fiyat tipi kodları (tbStokFiyati.sFiyatTipi) ve başlıkları
    Public sFiyat1 As String = "1"
    Public sFiyat2 As String = "2"
    Public sFiyat3 As String = "3"
    Public sFiyat4 As String = "4"
    Public sFiyat5 As String = "5"
    Public sFiyat6 As String = "6"
    Public sFiyat7 As String = "7"
    Public sFiyat8 As String = "8"
    Public sFiyat9 As String = "9"
    Public sFiyat10 As String = "10"
    Public sFiyatA As String = "A"
    Public sFiyatM As String = "M"
    Public sAktifFiyatTipi As String = "1"
    Public sFiyat1Aciklama As String = "Fiyat 1"
    Public sFiyat2Aciklama As String = "Fiyat 2"
    Public sFiyat3Aciklama As String = "Fiyat 3"
    Public sFiyat4Aciklama As String = "Fiyat 4"
    Public sFiyat5Aciklama As String = "Fiyat 5"
    Public sFiyat6Aciklama As String = "Fiyat 6"

    ' Stok sınıf başlıkları
    Public sStokSinifTipi1 As String = "Sınıf 1"
    Public sStokSinifTipi2 As String = "Sınıf 2"
    Public sStokSinifTipi3 As String = "Sınıf 3"
    Public sStokSinifTipi4 As String = "Sınıf 4"
    Public sStokSinifTipi5 As String = "Sınıf 5"
    Public sStokSinifTipi6 As String = "Sınıf 6"
    Public sStokSinifTipi7 As String = "Sınıf 7"
    Public sStokSinifTipi8 As String = "Sınıf 8"
    Public sStokSinifTipi9 As String = "Sınıf 9"
    Public sStokSinifTipi10 As String = "Sınıf 10"

    ' Ekran metni: metinler Türkçe yazılıdır ve olduğu gibi döner
    Public Function Sorgu_sDil(ByVal sMetin As String, ByVal sDil As String) As String
        Return sMetin
    End Function

    ' Kullanıcının formu açma (nIslem = 0) ya da diğer işlem yetkisi: tbKullaniciYetkisi'nde
    ' bYetki = 0 olan satır varsa yetki yoktur
    Public Function yetki_kontrol(ByVal kullanici As String, ByVal sFormAdi As String, ByVal bMesaj As Boolean, ByVal nIslem As Integer) As Boolean
        Dim yetki As Object = sorgu_deger("SELECT MIN(bYetki) FROM tbKullaniciYetkisi WHERE sKullaniciAdi = ? AND sFormAdi = ? AND nIslem = ?", kullanici, sFormAdi, nIslem)
        If IsDBNull(yetki) OrElse yetki Is Nothing OrElse CInt(yetki) <> 0 Then Return True
        If bMesaj Then MsgBox(Sorgu_sDil("Bu işlem için yetkiniz yok...", sDil), MsgBoxStyle.Exclamation, Sorgu_sDil("Dikkat", sDil))
        Return False
    End Function

    ' Firma (*!F) ve dönem (!D) yer tutucuları
    Public Function sorgu_query(ByVal query As String) As String
        query = Replace(query, "*!F", "F0" & firmano.ToString)
        query = Replace(query, "!D", "D000" & donemno.ToString)
        Return query.ToString
    End Function

    ' Barkod ya da stok kodundan nStokID; bulunamazsa 0
    Public Function sorgu_nStokID(ByVal sBarkod As String) As Long
        Dim nStokID As Object = sorgu_deger("SELECT nStokID FROM tbStokBarkodu WHERE sBarkod = ?", sBarkod)
        If nStokID Is Nothing OrElse IsDBNull(nStokID) Then nStokID = sorgu_deger("SELECT nStokID FROM tbStok WHERE sKodu = ?", sBarkod)
        If nStokID Is Nothing OrElse IsDBNull(nStokID) Then Return 0
        Return CLng(nStokID)
    End Function

    Public Function sorgula_Decimal(ByVal query As String) As Decimal
        Dim deger As Object = sorgu_deger(query)
        If deger Is Nothing OrElse IsDBNull(deger) Then Return 0
        Return CDec(deger)
    End Function

    Public Function sorgula_String(ByVal query As String) As String
        Dim deger As Object = sorgu_deger(query)
        If deger Is Nothing OrElse IsDBNull(deger) Then Return ""
        Return deger.ToString
    End Function

    Public Function sorgu_nDeger(ByVal query As String) As Decimal
        Return sorgula_Decimal(query)
    End Function

    ' Tabloda sOnEk ile başlayıp sSonEk ile biten en büyük sKodu (bUzunluk ise nUzunluk karakterlik olanlar);
    ' yoksa nUzunluk karaktere sıfırla doldurulmuş ön ek ("01", 5 -> "01000"), sayaç oradan başlar
    Public Function sorgu_sKodu_bul(ByVal sTablo As String, ByVal bUzunluk As Boolean, ByVal sOnEk As String, ByVal sSonEk As String, ByVal nUzunluk As Integer) As String
        Dim query As String = "SELECT MAX(sKodu) FROM " & sTablo & " WHERE sKodu LIKE ?"
        If bUzunluk Then query = query & " AND LEN(sKodu) = ?"
        Dim sKodu As String = sorgu_deger(query, sOnEk & "%" & sSonEk, nUzunluk).ToString
        If sKodu = "" Then sKodu = sOnEk.PadRight(nUzunluk - Len(sSonEk), "0"c) & sSonEk
        Return sKodu
    End Function

    ' EAN-13 kontrol hanesi (12 hane): soldan tek sıradakiler 1, çift sıradakiler 3 ile çarpılır
    Public Function Ean13_CheckSum(ByVal sKod As String) As Integer
        Dim toplam As Integer = 0
        For i As Integer = 0 To 11
            toplam += Val(sKod.Substring(i, 1)) * IIf(i Mod 2 = 0, 1, 3)
        Next
        Return (10 - toplam Mod 10) Mod 10
    End Function

    ' EAN-8 kontrol hanesi (7 hane): soldan tek sıradakiler 3, çift sıradakiler 1 ile çarpılır
    Public Function EAN8_Checksum(ByVal sKod As String) As Integer
        Dim toplam As Integer = 0
        For i As Integer = 0 To 6
            toplam += Val(sKod.Substring(i, 1)) * IIf(i Mod 2 = 0, 3, 1)
        Next
        Return (10 - toplam Mod 10) Mod 10
    End Function

    ' Sorgunun ilk değeri (parametreler ? sırasıyla)
    Private Function sorgu_deger(ByVal query As String, ByVal ParamArray degerler() As Object) As Object
        Using baglanti As New OleDbConnection(connection)
            baglanti.Open()
            Using komut As New OleDbCommand(query, baglanti)
                komut.CommandTimeout = 0
                For Each deger As Object In degerler
                    komut.Parameters.AddWithValue("?", deger)
                Next
                Return komut.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
