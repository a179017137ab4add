Imports System.IO

Partial Public Class AppYazarKasa

    Private Const sSatisKolonlari As String = "FISKODU, SIRANO, DUZELTMETIPI, ISLEMTIPI, TARIH, KASAID, MUSTERINO, MAGAZA, TUR, STOKKODU, " & _
        "ACIKLAMA, ZNO, KASIYER, ZKNO, ODEMEKODU, ODEMETUTARI, KDVORANI, MIKTAR, TUTAR, INDIRIMTIPI, INDIRIMORANI, INDIRIMTUTARI, " & _
        "NETTUTAR, KDVTUTARI, BIRIM, BRUT, FISTOPLAMI, TARIHSAAT, DURUM, KULLANICI, TAMINDIRIM, MUSTERIYOK"

    ' The receipt a header or total change applies to: correction type, sale/return, date,
    ' receipt number, Z number and register.
    Private Const sFisAnahtari As String = " WHERE DUZELTMETIPI = ? AND ISLEMTIPI = ? AND TARIH = ? AND KASAID = ? AND ZNO = ? AND ZKNO = ?"

    ''' <summary>
    ''' Saves one line read from a register file into BTBLINTERPOSSATIS, one column per argument.
    ''' The readers pass dates as text or as Date, so every argument is an Object.
    ''' </summary>
    Public Sub intersatiskayit(ByVal sFisKodu As Object, ByVal nSiraNo As Object, ByVal sDuzeltmeTipi As Object, ByVal nIslemTipi As Object, _
        ByVal dteTarih As Object, ByVal nKasaID As Object, ByVal sMusteriNo As Object, ByVal sMagaza As Object, ByVal nTur As Object, _
        ByVal nStokKodu As Object, ByVal sAciklama As Object, ByVal sZNo As Object, ByVal sKasiyer As Object, ByVal sZKNo As Object, _
        ByVal sOdemeKodu As Object, ByVal lOdemeTutari As Object, ByVal lKdvOrani As Object, ByVal lMiktar As Object, ByVal lTutar As Object, _
        ByVal sIndirimTipi As Object, ByVal lIndirimOrani As Object, ByVal lIndirimTutari As Object, ByVal lNetTutar As Object, _
        ByVal lKdvTutari As Object, ByVal sBirim As Object, ByVal lBrut As Object, ByVal lFisToplami As Object, ByVal dteTarihSaat As Object, _
        ByVal nDurum As Object, ByVal sKullanici As Object, ByVal bTamIndirim As Object, ByVal bMusteriYok As Object)

        sorgu_calistir("INSERT INTO BTBLINTERPOSSATIS (" & sSatisKolonlari & ") VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", _
            CStr(sFisKodu), CStr(nSiraNo), CStr(sDuzeltmeTipi), CStr(nIslemTipi), CDate(dteTarih), CStr(nKasaID), CStr(sMusteriNo), CStr(sMagaza), _
            CInt(nTur), CStr(nStokKodu), CStr(sAciklama), CStr(sZNo), CStr(sKasiyer), CStr(sZKNo), CStr(sOdemeKodu), CDec(lOdemeTutari), _
            CDec(lKdvOrani), CDec(lMiktar), CDec(lTutar), CStr(sIndirimTipi), CDec(lIndirimOrani), CDec(lIndirimTutari), CDec(lNetTutar), _
            CDec(lKdvTutari), CStr(sBirim), CDec(Val(lBrut)), CDec(lFisToplami), CDate(dteTarihSaat), CInt(nDurum), CStr(sKullanici), _
            CInt(bTamIndirim), CInt(bMusteriYok))
    End Sub

    ''' <summary>
    ''' Writes a discount into the line saved before it (line number nSiraNo of receipt sFisKodu):
    ''' the discount type, rate and amount and the line's net amounts. The other arguments are
    ''' those of intersatiskayit without the cashier.
    ''' </summary>
    Public Sub intersatiskayit_degistir(ByVal sFisKodu As Object, ByVal nSiraNo As Object, ByVal sDuzeltmeTipi As Object, ByVal nIslemTipi As Object, _
        ByVal dteTarih As Object, ByVal nKasaID As Object, ByVal sMusteriNo As Object, ByVal sMagaza As Object, ByVal nTur As Object, _
        ByVal nStokKodu As Object, ByVal sAciklama As Object, ByVal sZNo As Object, ByVal sZKNo As Object, _
        ByVal sOdemeKodu As Object, ByVal lOdemeTutari As Object, ByVal lKdvOrani As Object, ByVal lMiktar As Object, ByVal lTutar As Object, _
        ByVal sIndirimTipi As Object, ByVal lIndirimOrani As Object, ByVal lIndirimTutari As Object, ByVal lNetTutar As Object, _
        ByVal lKdvTutari As Object, ByVal sBirim As Object, ByVal lBrut As Object, ByVal lFisToplami As Object, ByVal dteTarihSaat As Object, _
        ByVal nDurum As Object, ByVal sKullanici As Object, ByVal bTamIndirim As Object, ByVal bMusteriYok As Object)

        sorgu_calistir("UPDATE BTBLINTERPOSSATIS SET INDIRIMTIPI = ?, INDIRIMORANI = ?, INDIRIMTUTARI = ?, NETTUTAR = ?, KDVTUTARI = ? " & _
            "WHERE FISKODU = ? AND SIRANO = ? AND DUZELTMETIPI = ? AND ISLEMTIPI = ? AND TARIH = ? AND KASAID = ? AND ZNO = ? AND ZKNO = ?", _
            CStr(sIndirimTipi), CDec(lIndirimOrani), CDec(lIndirimTutari), CDec(lNetTutar), CDec(lKdvTutari), _
            CStr(sFisKodu), CStr(nSiraNo), CStr(sDuzeltmeTipi), CStr(nIslemTipi), CDate(dteTarih), CStr(nKasaID), CStr(sZNo), CStr(sZKNo))
    End Sub

    ''' <summary>
    ''' Writes the receipt total into every line saved for the receipt.
    ''' </summary>
    Public Sub intersatiskayit_toplam_degistir(ByVal sDuzeltmeTipi As Object, ByVal nIslemTipi As Object, ByVal dteTarih As Object, ByVal nKasaID As Object, _
        ByVal sZNo As Object, ByVal sZKNo As Object, ByVal lFisToplami As Object, ByVal sKullanici As Object, ByVal bTamIndirim As Object)

        sorgu_calistir("UPDATE BTBLINTERPOSSATIS SET FISTOPLAMI = ?, KULLANICI = ?, TAMINDIRIM = ?" & sFisAnahtari, _
            CDec(lFisToplami), CStr(sKullanici), CInt(bTamIndirim), _
            CStr(sDuzeltmeTipi), CStr(nIslemTipi), CDate(dteTarih), CStr(nKasaID), CStr(sZNo), CStr(sZKNo))
    End Sub

    ''' <summary>
    ''' Writes the receipt's customer, status and flags into every line saved for the receipt.
    ''' </summary>
    Public Sub intersatiskayit_baslik_degistir(ByVal sDuzeltmeTipi As Object, ByVal nIslemTipi As Object, ByVal dteTarih As Object, ByVal nKasaID As Object, _
        ByVal sMusteriNo As Object, ByVal sZNo As Object, ByVal sZKNo As Object, ByVal nDurum As Object, ByVal sKullanici As Object, _
        ByVal bTamIndirim As Object, ByVal bMusteriYok As Object)

        sorgu_calistir("UPDATE BTBLINTERPOSSATIS SET MUSTERINO = ?, DURUM = ?, KULLANICI = ?, TAMINDIRIM = ?, MUSTERIYOK = ?" & sFisAnahtari, _
            CStr(sMusteriNo), CInt(nDurum), CStr(sKullanici), CInt(bTamIndirim), CInt(bMusteriYok), _
            CStr(sDuzeltmeTipi), CStr(nIslemTipi), CDate(dteTarih), CStr(nKasaID), CStr(sZNo), CStr(sZKNo))
    End Sub

    ' Sale and return lines (types 3 and 4) of the days chosen in frmkasaara.
    Private Const sCiroSatirlari As String = " FROM BTBLINTERPOSSATIS WHERE TUR IN (3, 4) AND TARIH >= ? AND TARIH <= ?"

    ''' <summary>
    ''' Turnover of the chosen days by hour of sale: table POS (SAAT, ADET, TUTAR).
    ''' </summary>
    Function intercirosaatlik() As DataSet
        Dim ds As DataSet = sorgu_ds("SELECT TARIHSAAT, TUTAR" & sCiroSatirlari & " ORDER BY TARIHSAAT", frmkasaara.dteIlk.Date, frmkasaara.dteSon.Date)
        Dim pos As New DataTable("POS")
        pos.Columns.Add("SAAT", GetType(Integer))
        pos.Columns.Add("ADET", GetType(Integer))
        pos.Columns.Add("TUTAR", GetType(Decimal))
        pos.PrimaryKey = New DataColumn() {pos.Columns("SAAT")}
        For Each drow As DataRow In ds.Tables(0).Rows
            Dim satir As DataRow = pos.Rows.Find(CDate(drow("TARIHSAAT")).Hour)
            If satir Is Nothing Then satir = pos.Rows.Add(CDate(drow("TARIHSAAT")).Hour, 0, 0D)
            satir("ADET") += 1
            satir("TUTAR") += drow("TUTAR")
        Next
        Dim sonuc As New DataSet
        sonuc.Tables.Add(pos)
        Return sonuc
    End Function

    ''' <summary>
    ''' Turnover of the chosen days by cashier: table POS (KASIYER, ADET, TUTAR).
    ''' </summary>
    Function intercirokasiyer() As DataSet
        Dim ds As DataSet = sorgu_ds("SELECT KASIYER, COUNT(*) AS ADET, SUM(TUTAR) AS TUTAR" & sCiroSatirlari & " GROUP BY KASIYER ORDER BY KASIYER", frmkasaara.dteIlk.Date, frmkasaara.dteSon.Date)
        ds.Tables(0).TableName = "POS"
        Return ds
    End Function

    ''' <summary>
    ''' Turnover of the chosen days by VAT rate: table POS (KDVORANI, ADET, TUTAR).
    ''' </summary>
    Function intercirokdv() As DataSet
        Dim ds As DataSet = sorgu_ds("SELECT KDVORANI, COUNT(*) AS ADET, SUM(TUTAR) AS TUTAR" & sCiroSatirlari & " GROUP BY KDVORANI ORDER BY KDVORANI", frmkasaara.dteIlk.Date, frmkasaara.dteSon.Date)
        ds.Tables(0).TableName = "POS"
        Return ds
    End Function

    ''' <summary>
    ''' Writes c:\Formlar\database\etiket.prn: one ZPL label per stock row of dataset1 (name, EAN-13
    ''' barcode, price of FIYAT1), printed miktar times, with the stored graphic logo on top when one
    ''' is named. sayi is the number of products written.
    ''' </summary>
    Private Sub dosyaolustur_zebra_urunetiket(ByVal miktar As Integer, ByVal logo As String)
        Dim sw As StreamWriter = New StreamWriter(yol("c:\Formlar\database\etiket.prn"), False)
        sayi = 0
        For Each drow As DataRow In dataset1.Tables(0).Rows
            If Trim(drow("sBarkod").ToString) = "" Then Continue For
            sw.WriteLine("^XA")
            If Trim(logo) <> "" Then sw.WriteLine("^FO20,10^XG" & Trim(logo) & ",1,1^FS")
            sw.WriteLine("^FO20,60^A0N,30,30^FD" & degeruzunlukkontrol(UCase(Trim(drow("sAciklama").ToString)), 30).TrimEnd() & "^FS")
            sw.WriteLine("^FO20,100^BEN,70,Y,N^FD" & Trim(drow("sBarkod").ToString) & "^FS")
            sw.WriteLine("^FO20,210^A0N,40,40^FD" & FormatNumber(drow("FIYAT1"), 2) & " TL^FS")
            sw.WriteLine("^PQ" & miktar)
            sw.WriteLine("^XZ")
            sayi += 1
        Next
        sw.Close()
    End Sub

End Class
