' Reads cash-register sales export files and books each sale line, plus two closing records per
' receipt, through intersatiskayit. Simenes_satisoku parses fixed 140-character lines and
' NCR_satisoku fixed 78-character lines. Each method opens the file twice: one pass counts lines
' for a wait dialog, and the other parses and books them. Parsed values are locals that carry over
' from line to line, so when the receipt number changes, the closing records are written with the
' previous line's receipt number, dates and running total, and a final pair is written after the
' file ends. Both methods set the shared status field to False on entry.
Imports DevExpress.XtraEditors

Partial Public Class AppYazarKasa

    Private status As Object

    ''' <summary>
    ''' If a field conversion or an intersatiskayit call throws, control leaves through the Finally
    ''' block, so the final closing records for that file are not written.
    ''' </summary>
    Public Sub Simenes_satisoku(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer)
        status = False
        Dim myCmd As OleDb.OleDbCommand
        Dim myConnection As OleDb.OleDbConnection

        Dim sBelgeNo As String
        Dim dFaturaTarihi As String
        Dim dTESLIMTARIHI As String
        Dim nSatirNo As Integer
        Dim sSeriNo As String
        Dim nBelgeTipi As Integer
        Dim nBirimFiyati As Decimal
        Dim nTutar As Decimal
        Dim nKDVOrani As Decimal
        Dim nBrut As Decimal
        Dim sSaticiRumuz As String
        Dim sIsyeriRumuzu As String
        Dim sNot As String
        Dim nOdemeTipi As String
        Dim sOdemeTipi As String
        Dim sKapanisTipi As String
        Dim nMusteriID As Integer
        Dim sStokKodu As String
        Dim nBirimF As Decimal
        Dim nMiktar As Decimal
        Dim nTutarNet As Decimal
        Dim nTutarBrut As Decimal
        Dim nIskontoTutari As Decimal
        Dim nDovizKurKatsayisi As Decimal
        Dim Donustur As String
        Dim nGunBasiOncekiToplam As Decimal

        Dim dosyaAdi As String = dosya 'Program da çağırdığım dosya bir bir text dosyası 

        Dim fisDosya As String
        Dim txtStrmRD As System.IO.StreamReader
        Dim txtStrmRD2 As System.IO.StreamReader

        Dim sOkunanSatir As String
        Dim sKontrolSatiri As String

        ' The two readers are independent: txtStrmRD2 is used up by the counting pass and closed
        ' before txtStrmRD starts the booking pass.
        txtStrmRD = System.IO.File.OpenText(dosyaAdi)
        txtStrmRD2 = System.IO.File.OpenText(dosyaAdi)
        Dim fisNo As Integer
        fisDosya = ""
        sBelgeNo = ""
        sNot = ""
        ' Donustur is a String, so this stores "0".
        Donustur = 0
        sSeriNo = ""
        fisNo = 0
        sOdemeTipi = "P"
        nSatirNo = 0
        ' These starting dates are what CDate receives in the closing records after the loop when
        ' the file holds no line of 140 characters or more.
        dFaturaTarihi = "01/01/1900"
        dTESLIMTARIHI = "01/01/1900"
        sIsyeriRumuzu = ""
        ' 3 is the sale-line type. A type character other than 1 or 4 keeps whatever type the
        ' previous line left.
        nBelgeTipi = 3
        nMusteriID = 0
        sStokKodu = ""
        nTutar = 0
        nBirimFiyati = 0
        nKDVOrani = 0
        nMiktar = 0
        nBirimF = 0
        nTutarNet = 0
        sSaticiRumuz = "TOP"
        nIskontoTutari = 0
        nDovizKurKatsayisi = 0
        nGunBasiOncekiToplam = 0
        nOdemeTipi = "01"
        sKapanisTipi = "NAK"
        nTutarBrut = 0

        Dim basla As Boolean
        basla = True
        Dim baslaIrsaliye As Boolean
        baslaIrsaliye = False
        Dim baslaIade As Boolean
        baslaIade = False
        nBrut = 0

        Dim HataliKayit As Integer = 0
        Dim nKayitSayisi As Integer = 0

        Do While txtStrmRD2.Peek() > -1
            sKontrolSatiri = txtStrmRD2.ReadLine
            Try
                ' This pass only counts lines of exactly 140 characters for the wait dialog. The
                ' main loop skips a shorter line.
                If Len(sKontrolSatiri) = 140 Then nKayitSayisi = nKayitSayisi + 1 : HataliKayit = HataliKayit + 1
            Catch ex As Exception
                XtraMessageBox.Show(dosya.ToString & Sorgu_sDil("İsimli Dosyada ", sDil) & CStr(HataliKayit) & Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", sDil), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        Loop
        txtStrmRD2.Close()
        Dim dlg As New brkdutil.WaitDlgFrm("Toplam Satır :" & nKayitSayisi)
        ' Reset so the booking pass counts every line it reads, short ones included. sBelgeNo
        ' takes this count, so the third line of the file books with document number "3".
        nKayitSayisi = 0

        myCmd = New OleDb.OleDbCommand()
        myConnection = New OleDb.OleDbConnection
        myConnection.ConnectionString = connection
        myCmd.CommandTimeout = 0
        myCmd.Connection = myConnection

        Try
        Do While txtStrmRD.Peek() > -1
            nKayitSayisi = nKayitSayisi + 1
            sOkunanSatir = txtStrmRD.ReadLine
            If Len(sOkunanSatir) < 140 Then Continue Do
            ' A receipt closes when the receipt number in columns 17-22 differs from the previous
            ' line's. fisDosya stays empty until a line is booked, which keeps the first line from
            ' closing a receipt that was never opened. This block must run before fisNo, fisDosya
            ' and the dates are overwritten below, because the closing records carry the previous
            ' receipt's values.
            If fisNo <> Trim(sOkunanSatir.Substring(17, 6)) And fisDosya <> "" Then
                sKapanisTipi = "N"

                nTutarBrut = nGunBasiOncekiToplam

                nBelgeTipi = 9
                ' The type-9 record carries closing type "N" and the receipt's signed total twice,
                ' once as nTutarBrut and once as nGunBasiOncekiToplam. Line fields are passed as
                ' zeros.
                intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, sKapanisTipi, nTutarBrut, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), 1)
                nBelgeTipi = 11
                basla = True
                ' In Visual Basic CInt(True) is -1, so the type-11 record's last argument is -1
                ' while line records pass 1. baslaIade stays False and always goes as 0.
                intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), CInt(basla))

                nBelgeTipi = 3
                ' Resetting here makes the next receipt's sum start from zero before its first
                ' line is added.
                nGunBasiOncekiToplam = 0
            End If
            ' fisNo is an Integer, so the receipt field is converted to a number ("000123" becomes
            ' 123), and a non-numeric field raises a conversion error. fisDosya joins the raw
            ' store code from columns 135-137 and the raw receipt text, e.g. "012" and "000123"
            ' give "D012000123".
            fisNo = Trim(sOkunanSatir.Substring(17, 6))
            fisDosya = "D" & Trim(sOkunanSatir.Substring(135, 3)) & Trim(sOkunanSatir.Substring(17, 6))
            sSeriNo = Trim(sOkunanSatir.Substring(0, 5))

            Dim sYil As String = ""
            Dim sAy As String = ""
            Dim sGun As String = ""
            Dim Shh As String = ""
            Dim sDk As String = ""

            ' Layout: serial in columns 0-4, year 5-8, month 9-10, day 11-12, hour 13-14, minute
            ' 15-16.
            sYil = Trim(sOkunanSatir.Substring(5, 4))
            sAy = Trim(sOkunanSatir.Substring(9, 2))
            sGun = Trim(sOkunanSatir.Substring(11, 2))
            Shh = Trim(sOkunanSatir.Substring(13, 2))
            sDk = Trim(sOkunanSatir.Substring(15, 2))

            ' The text is day/month/year, and CDate parses it by the current culture, so it is
            ' read as intended only where the short date puts the day first.
            dFaturaTarihi = sGun & "/" & sAy & "/" & sYil
            dTESLIMTARIHI = dFaturaTarihi & " " & Shh & ":" & sDk
            sNot = Trim(sOkunanSatir.Substring(23, 4))
            nMusteriID = Trim(sOkunanSatir.Substring(35, 6))
            ' Despite its name, nTutar holds the quantity from columns 51-59. It is the divisor
            ' below and goes in the argument slot where NCR_satisoku passes its quantity.
            nTutar = Trim(sOkunanSatir.Substring(51, 9))
            nKDVOrani = Trim(sOkunanSatir.Substring(60, 12))
            nKDVOrani = nKDVOrani / 100
            ' The amount field is in hundredths: "12345" becomes 123.45, and with 3 in columns
            ' 51-59 the unit price is 41.15. An empty quantity counts as one piece.
            nBirimFiyati = If(nTutar = 0, nKDVOrani, nKDVOrani / nTutar)
            nBirimF = nBirimFiyati
            nTutarNet = nKDVOrani


            ' A return (type 4) makes quantity, amount and net negative, so it reduces the receipt
            ' total. For example, a 200.00 sale followed by a 123.45 return leaves 76.55.
            If Trim(sOkunanSatir.Substring(139, 1)) = 4 Then

                nTutar = -nTutar
                nKDVOrani = -nKDVOrani
                nTutarNet = -nTutarNet
                nBelgeTipi = 4
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 1 Then

                nBelgeTipi = 3
            End If
            nGunBasiOncekiToplam = nGunBasiOncekiToplam + nTutarNet


            ' Columns 72-76 go unscaled into the nBrut argument.
            nBrut = Trim(sOkunanSatir.Substring(72, 5))
            ' sMagaza is ByVal, so this per-line override stays local. The closing records reuse
            ' the last line's store.
            sMagaza = "D" & Trim(sOkunanSatir.Substring(135, 3))

            sBelgeNo = CStr(nKayitSayisi)

            ' Columns 2 and 3 give "K"; 1 and 4 through 9 give "P". Any other character keeps the
            ' previous line's value, which starts as "P".
            If Trim(sOkunanSatir.Substring(139, 1)) = 1 Then
                sOdemeTipi = "P"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 2 Then
                sOdemeTipi = "K"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 3 Then
                sOdemeTipi = "K"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 4 Then
                sOdemeTipi = "P"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 5 Then
                sOdemeTipi = "P"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 6 Then
                sOdemeTipi = "P"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 7 Then
                sOdemeTipi = "P"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 8 Then
                sOdemeTipi = "P"
            ElseIf Trim(sOkunanSatir.Substring(139, 1)) = 9 Then
                sOdemeTipi = "P"
            End If

            ' Argument slots: 10 customer ID, 17 quantity, 19 signed net, 23 unit price, 24 signed
            ' amount, 26 nBrut. nSatirNo is never changed, so every record passes 0.
            intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, nMusteriID, sStokKodu, sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, "", 0, nTutar, nBirimF, nTutarNet, "", 0, 0, nBirimFiyati, nKDVOrani, nOdemeTipi, nBrut, 0, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), 1)

        Loop
        Finally
        ' Runs whether the loop ends normally or by an exception, so the file handle and the wait
        ' dialog are always released.
        txtStrmRD.Close()
        dlg.Close()
        End Try
        ' Closes the last receipt, which the change test never reaches because no later line
        ' differs from it. This pair is also written when nothing was booked, with an empty
        ' fisDosya.
        sKapanisTipi = "N"
        nTutarBrut = nGunBasiOncekiToplam
        nBelgeTipi = 9
        intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, sKapanisTipi, nTutarBrut, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), 1)
        nBelgeTipi = 11
        basla = True
        intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), CInt(basla))

        nBelgeTipi = 3
        nGunBasiOncekiToplam = 0
    End Sub

    ''' <summary>
    ''' Only lines of at least 78 characters with "S" in column 32 are booked. Other lines are still
    ''' counted for sBelgeNo. The payment type is always "P", and the store comes from sDepo instead
    ''' of the sMagaza argument.
    ''' </summary>
    Public Sub NCR_satisoku(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String)
        status = False
        Dim myCmd As OleDb.OleDbCommand
        Dim myConnection As OleDb.OleDbConnection

        Dim sBelgeNo As String
        Dim dFaturaTarihi As String
        Dim dTESLIMTARIHI As String
        Dim nSatirNo As Integer
        Dim sSeriNo As String
        Dim nBelgeTipi As Integer
        Dim nBirimFiyati As Decimal
        Dim nTutar As Decimal
        Dim nKdvTutar As Decimal
        Dim nBrut As Decimal
        Dim sSaticiRumuz As String
        Dim sIsyeriRumuzu As String
        Dim nOdemeTipi As String
        Dim sOdemeTipi As String
        Dim sKapanisTipi As String
        Dim sStokKodu As String
        Dim nStokID As Integer
        Dim nBirimF As Decimal
        Dim nMiktar As Decimal
        Dim nTutarNet As Decimal
        Dim nTutarBrut As Decimal
        Dim nIskontoTutari As Decimal
        Dim nDovizKurKatsayisi As Decimal
        Dim Donustur As String
        Dim sStokAdi As String
        Dim nGunBasiOncekiToplam As Decimal

        Dim dosyaAdi As String = dosya 'Program da çağırdığım dosya bir bir text dosyası 

        Dim fisDosya As String
        Dim txtStrmRD As System.IO.StreamReader
        Dim txtStrmRD2 As System.IO.StreamReader

        Dim sOkunanSatir As String
        Dim sKontrolSatiri As String

        txtStrmRD = System.IO.File.OpenText(dosyaAdi)
        txtStrmRD2 = System.IO.File.OpenText(dosyaAdi)
        Dim fisNo As Integer
        Dim sMiktar1 As String
        fisDosya = ""
        sBelgeNo = ""
        sStokAdi = ""
        Donustur = 0
        sSeriNo = ""
        fisNo = 0
        sOdemeTipi = "P"
        nSatirNo = 0
        dFaturaTarihi = "01/01/1900"
        dTESLIMTARIHI = "01/01/1900"
        sIsyeriRumuzu = ""
        nBelgeTipi = 3
        nStokID = 0
        sStokKodu = ""
        nMiktar = 0
        nBirimFiyati = 0
        nTutar = 0
        nDovizKurKatsayisi = 0
        nBirimF = 0
        nKdvTutar = 0
        sSaticiRumuz = "TOP"
        nIskontoTutari = 0
        nTutarNet = 0
        nGunBasiOncekiToplam = 0
        nOdemeTipi = ""
        sKapanisTipi = "NAK"
        nTutarBrut = 0

        Dim basla As Boolean
        basla = True
        Dim baslaIrsaliye As Boolean
        baslaIrsaliye = False
        Dim baslaIade As Boolean
        baslaIade = False
        Dim bGramajli As Boolean
        bGramajli = False
        nBrut = 0

        Dim HataliKayit As Integer = 0
        Dim nKayitSayisi As Integer = 0

        Do While txtStrmRD2.Peek() > -1
            sKontrolSatiri = txtStrmRD2.ReadLine
            Try
                ' The count uses exactly 78 characters, while booking also accepts longer lines,
                ' so the dialog total can be lower than the number of lines booked.
                If Len(sKontrolSatiri) = 78 Then nKayitSayisi = nKayitSayisi + 1 : HataliKayit = HataliKayit + 1
            Catch ex As Exception
                XtraMessageBox.Show(dosya.ToString & Sorgu_sDil("İsimli Dosyada ", sDil) & CStr(HataliKayit) & Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", sDil), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        Loop
        txtStrmRD2.Close()
        Dim dlg As New brkdutil.WaitDlgFrm("Toplam Satır :" & nKayitSayisi)
        nKayitSayisi = 0

        myCmd = New OleDb.OleDbCommand()
        myConnection = New OleDb.OleDbConnection
        myConnection.ConnectionString = connection
        myCmd.CommandTimeout = 0
        myCmd.Connection = myConnection

        Try
        Do While txtStrmRD.Peek() > -1
            nKayitSayisi = nKayitSayisi + 1
            sOkunanSatir = txtStrmRD.ReadLine
            If Len(sOkunanSatir) >= 78 AndAlso Trim(sOkunanSatir.Substring(32, 1)) = "S" Then
                ' Receipt numbers come from columns 23-26, and the closing rule is the same as for
                ' Siemens files.
                If fisNo <> Trim(sOkunanSatir.Substring(23, 4)) And fisDosya <> "" Then
                    sKapanisTipi = "N"

                    nTutarBrut = nGunBasiOncekiToplam

                    nBelgeTipi = 9
                    intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, sKapanisTipi, nTutarBrut, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), 1)
                    nBelgeTipi = 11
                    basla = True
                    intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), CInt(basla))

                    nBelgeTipi = 3
                    nGunBasiOncekiToplam = 0
                End If
                fisNo = Trim(sOkunanSatir.Substring(23, 4))
                ' No store code here: receipt "0042" gives "D0042", while fisNo becomes 42.
                fisDosya = "D" & Trim(sOkunanSatir.Substring(23, 4))
                sSeriNo = Trim(sOkunanSatir.Substring(5, 3))

                Dim sYil As String = ""
                Dim sAy As String = ""
                Dim sGun As String = ""
                Dim Shh As String = ""
                Dim sDk As String = ""

                ' The two-digit year in columns 9-10 is prefixed with "20". Month is in 11-12, day
                ' 13-14, hour 16-17, minute 18-19.
                sYil = "20" & Trim(sOkunanSatir.Substring(9, 2))
                sAy = Trim(sOkunanSatir.Substring(11, 2))
                sGun = Trim(sOkunanSatir.Substring(13, 2))
                Shh = Trim(sOkunanSatir.Substring(16, 2))
                sDk = Trim(sOkunanSatir.Substring(18, 2))

                dFaturaTarihi = sGun & "/" & sAy & "/" & sYil
                dTESLIMTARIHI = dFaturaTarihi & " " & Shh & ":" & sDk
                sStokAdi = Trim(sOkunanSatir.Substring(28, 3))
                sStokKodu = Trim(sOkunanSatir.Substring(43, 16))

                ' Weighed-item check. With sGramaj "27", code "2712345000017" becomes "12345" and
                ' bGramajli is True. The length test guarantees the seven characters Substring(2,
                ' 5) needs, so codes of six or fewer characters never match.
                If sStokKodu.Length > 6 Then
                    If Trim(sStokKodu.Substring(0, 2)) = Strings.Left(sGramaj, 2) Then
                        sStokKodu = Trim(sStokKodu.Substring(2, 5))
                        bGramajli = True
                    Else
                        bGramajli = False
                    End If
                Else
                    bGramajli = False
                End If

                nStokID = sorgu_nStokID(sStokKodu)
                ' Right keeps the last six digits of the looked-up ID, so 1234567 becomes 234567.
                ' Shorter IDs pass unchanged.
                nStokID = Strings.Right(nStokID.ToString, 6)
                sStokKodu = sStokKodu

                sMiktar1 = Trim(sOkunanSatir.Substring(62, 6))
                ' Quantity is read only when columns 62-67 end in "10". Otherwise the line is
                ' one piece.
                nMiktar = 1
                ' Plain items take their quantity from columns 60-63; weighed items reuse the
                ' whole field in columns 62-67.
                If Strings.Right(sMiktar1, 2) = "10" Then
                    If bGramajli = False Then
                        nMiktar = Trim(sOkunanSatir.Substring(60, 4))
                    Else
                        nMiktar = Trim(sOkunanSatir.Substring(62, 6))
                    End If
                End If
                ' Columns 69-77 hold the amount in hundredths: "000002500" is 25.00, which with
                ' quantity 2 gives a unit price of 12.5.
                nTutar = Trim(sOkunanSatir.Substring(69, 9))

                nTutar = nTutar / 100
                ' A zero quantity read from the file raises DivideByZeroException in this Decimal
                ' division.
                nBirimFiyati = nTutar / nMiktar
                nBirimF = nBirimFiyati
                nKdvTutar = CDec(nTutar)
                ' The sign is in column 59: "-" negates quantity, amount and net and marks a
                ' return (type 4), and "+" marks a sale. Any other character keeps the previous
                ' type.
                If Trim(sOkunanSatir.Substring(59, 1)) = "-" Then

                    nMiktar = -nMiktar
                    nTutar = -nTutar

                    nKdvTutar = -nKdvTutar
                    nBelgeTipi = 4
                ElseIf Trim(sOkunanSatir.Substring(59, 1)) = "+" Then
                    nBelgeTipi = 3
                End If
                nGunBasiOncekiToplam = nGunBasiOncekiToplam + nKdvTutar


                ' NCR lines carry no gross field, so nBrut is always booked as 0.
                nBrut = 0

                sMagaza = sDepo
                sBelgeNo = CStr(nKayitSayisi)

                sOdemeTipi = "P"

                ' Same slot layout as the Siemens line record, with nStokID in slot 10 and the
                ' signed amount in slots 19 and 24.
                intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, nStokID, sStokKodu, sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, "", 0, nMiktar, nBirimF, nKdvTutar, "", 0, 0, nBirimFiyati, nTutar, nOdemeTipi, nBrut, 0, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), 1)

            End If
        Loop
        Finally
        txtStrmRD.Close()
        dlg.Close()
        End Try
        ' Closes the last receipt after the file ends, using the values left by the final booked
        ' line, or the starting values if no line qualified.
        sKapanisTipi = "N"
        nTutarBrut = nGunBasiOncekiToplam
        nBelgeTipi = 9
        intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, sKapanisTipi, nTutarBrut, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), 1)
        nBelgeTipi = 11
        basla = True
        intersatiskayit(fisDosya, sBelgeNo, sOdemeTipi, nSatirNo, CDate(dFaturaTarihi), fisNo, Donustur, sMagaza, nBelgeTipi, 0, "", sIsyeriRumuzu, sSaticiRumuzu, sSeriNo, "", 0, 0, 0, 0, "", 0, 0, 0, 0, "", 0, nGunBasiOncekiToplam, CDate(dTESLIMTARIHI), nStatus, sKullanici, CInt(baslaIade), CInt(basla))

        nBelgeTipi = 3
        nGunBasiOncekiToplam = 0

    End Sub


End Class
