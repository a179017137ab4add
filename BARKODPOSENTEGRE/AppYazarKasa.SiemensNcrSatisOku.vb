' Both methods read a fixed-width sales export file, turn each usable line into a sale record, and
' hand every record to intersatiskayit, passing nStatus and sKullanici through unchanged. Each
' method opens the file twice. The first pass only counts lines for a wait dialog, and the second
' pass parses the lines. Lines are grouped by receipt number, and a signed running total is kept
' in ndepo. When the receipt number changes, and once more after the last line, a type 9 record
' carrying that total and a type 11 record are written before the next receipt starts.
' Simenes_satisoku reads 140-character lines. NCR_satisoku reads 78-character lines marked "S" and
' also looks up a stock id from the barcode.
Imports System.Data.OleDb

Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting

Imports System.IO.Ports
Imports DevExpress.XtraTab


Imports System.Management

Partial Public Class AppYazarKasa

#Region "Simens"


    ''' <summary>
    ''' Parses a 140-character-per-line layout. sMagaza is overwritten from every parsed line, so
    ''' the value passed in reaches intersatiskayit only through the closing records of a file that
    ''' has no line of 140 or more characters.
    ''' </summary>
    Public Sub Simenes_satisoku(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer)


        status = False
        Dim sdosya As String
        sdosya = dosya
        Dim sr2, sr3 As System.IO.StreamReader

        ' Two independent readers on the same path are used. sr3 is used up by the counting pass
        ' and closed after it, while sr2 does the parsing and is closed in the Finally block.
        sr2 = System.IO.File.OpenText(sdosya)
        sr3 = System.IO.File.OpenText(sdosya)

        Dim dosyasatir, _
        deneme1, _
        sZaman, _
        sBarkod, _
        sFatNo, _
        sKasadi, _
        sStokID As String

        Dim FisNo, nKDVOrani, nZNO, sIslem As Integer
        Dim sTarih, _
        sTarih2, _
        sOdemeTipi, _
        sSimgeID As String

        Dim nIskontoTutarYuzde, _
        nMalBedeliNetKDV, _
        nMalBedeliNetKDVsiz, _
        nIskontoTutar, _
        nBirimFiyati, _
        nTutar, _
        ndepo, _
        nIskontoYuzdeBirim, _
        nIskontoBirim, _
        nDongu2, _
        sTutar As Decimal

        Dim i1 As Integer
        Dim sStokAdi, sNakit As String
        Dim satir As String

        ' These starting values are what the closing records after the loop receive when no line
        ' is parsed. "01/01/1900" keeps CDate(sTarih) and CDate(sTarih2) from failing in that
        ' case.
        dosyasatir = ""
        deneme1 = ""
        sFatNo = ""
        sKasadi = 0
        sZaman = ""
        FisNo = 0
        sOdemeTipi = "P"
        nKDVOrani = 0
        sTarih = "01/01/1900"
        sTarih2 = "01/01/1900"
        sStokAdi = ""
        sIslem = 3
        nZNO = 0
        sBarkod = ""
        nMalBedeliNetKDV = 0
        nIskontoTutarYuzde = 0
        nIskontoTutar = 0
        nDongu2 = 0
        nIskontoYuzdeBirim = 0
        nIskontoBirim = 0
        sStokID = "TOP"
        nMalBedeliNetKDVsiz = 0
        nTutar = 0
        ndepo = 0
        sSimgeID = "01"
        sNakit = "NAK"
        sTutar = 0


        ' copyCase is only ever set to True. CInt(True) is -1 in Visual Basic, so each type 11
        ' record gets -1 as its last argument while every other call passes 1. CInt(sNakitcase) is
        ' CInt(False), which is 0.
        Dim copyCase As Boolean = True
        Dim sipariscase As Boolean = False
        Dim sNakitcase As Boolean = False
        nBirimFiyati = 0
        Dim say As Integer = 0
        i1 = 0


        ' This pass only counts lines of exactly 140 characters for the wait dialog. The
        ' second pass parses every line and skips a shorter one.
        While sr3.Peek > -1
            satir = sr3.ReadLine()
            Try
                If Len(satir) = 140 Then
                    i1 = i1 + 1

                    say = say + 1
                End If

            Catch err As Exception
                XtraMessageBox.Show(dosya.ToString + Sorgu_sDil("İsimli Dosyada ", sDil) & say & Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", sDil), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)

            End Try
        End While
        sr3.Close()

        ' The dialog shows the count of 140-character lines. i1 is then reset so that in the
        ' second pass it numbers every physical line, short ones included, and that number becomes
        ' deneme1.
        Dim fm2 As New brkdutil.WaitDlgFrm("Toplam Satır :" & i1)
        i1 = 0

        Dim oCmd As New OleDbCommand
        Dim oConnx As New OleDbConnection
        oConnx.ConnectionString = AppYazarKasa.connection
        oCmd.CommandTimeout = 0
        oCmd.Connection = oConnx

        Dim dsatir As String
        Try
        While sr2.Peek > -1


            i1 = i1 + 1
            dsatir = sr2.ReadLine()
            If Len(dsatir) < 140 Then Continue While
            ' A change in the receipt number (columns 17-22) ends the previous receipt. deneme1
            ' stays empty until a line is read, which keeps the first line from flushing the
            ' starting values. A non-numeric field makes CDbl throw.
            If Not (FisNo = CDbl(Trim(dsatir.Substring(17, 6)))) And deneme1 <> "" Then


                ' The closing pair runs before the new line's fields are parsed, so dosyasatir,
                ' FisNo, the dates and sOdemeTipi still hold the previous receipt's values. ndepo
                ' is the signed sum of that receipt's column 60-71 amounts. For example, 12.50 and
                ' a status-4 line of 2.50 give 10.00, which is passed both as sTutar and as ndepo.
                sNakit = "N"
                sTutar = ndepo
                sIslem = 9
                intersatiskayit(dosyasatir, _
                      deneme1, _
                      sOdemeTipi, _
                      nKDVOrani, _
                      CDate(sTarih), _
                      FisNo, _
                      sKasadi, _
                      sMagaza, _
                      sIslem, _
                      0, _
                      "", _
                      sStokAdi, _
                      KeyCode.sSaticiRumuzu, _
                      sZaman, _
                      sNakit, _
                      sTutar, _
                      0, _
                      0, _
                      0, _
                      "", _
                      0, _
                      0, _
                      0, _
                      0, _
                      "", _
                      0, _
                      ndepo, _
                      CDate(sTarih2), _
                      nStatus, _
                      sKullanici, _
                      CInt(sNakitcase), _
                      1)


                ' The second closing record has the same receipt values with no cash fields, and
                ' it is flagged by CInt(copyCase).
                sIslem = 11
                copyCase = True
                intersatiskayit(dosyasatir, _
                      deneme1, _
                      sOdemeTipi, _
                      nKDVOrani, _
                      CDate(sTarih), _
                      FisNo, _
                      sKasadi, _
                      sMagaza, _
                      sIslem, _
                      0, _
                      "", _
                      sStokAdi, _
                      KeyCode.sSaticiRumuzu, _
                      sZaman, _
                      "", _
                      0, _
                      0, _
                      0, _
                      0, _
                      "", _
                      0, _
                      0, _
                      0, _
                      0, _
                      "", _
                      0, _
                      ndepo, _
                      CDate(sTarih2), _
                      nStatus, _
                      sKullanici, _
                      CInt(sNakitcase), _
                      CInt(copyCase))
                ' Resetting here makes the next receipt start as type 3 with a zero total.
                ' Otherwise a status other than 1 or 4 on its first line would inherit the last
                ' type, and its total would include the old sum.
                sIslem = 3
                ndepo = 0

            End If

            ' FisNo must be updated after the break check above, because that check compares
            ' against the previous line's value.
            FisNo = CInt(Trim(dsatir.Substring(17, 6)))

            ' The key combines the store code in columns 135-137 with the receipt number. For
            ' example, "012" and "000345" give "D012000345".
            dosyasatir = "D" & Trim(dsatir.Substring(135, 3)) & Trim(dsatir.Substring(17, 6))


            ' Columns 0-4 hold the time value passed as sZaman.
            sZaman = Trim(dsatir.Substring(0, 5))
            Dim gun, ay, yil, saat, dakika As String

            ay = ""
            gun = ""
            yil = ""
            saat = ""
            dakika = ""

            ' ay takes four characters (columns 5-8), and the other parts take two each from
            ' columns 9-16.
            ay = Trim(dsatir.Substring(5, 4))
            gun = Trim(dsatir.Substring(9, 2))
            yil = Trim(dsatir.Substring(11, 2))
            saat = Trim(dsatir.Substring(13, 2))
            dakika = Trim(dsatir.Substring(15, 2))


            ' sTarih is assembled in the order yil/gun/ay. CDate later reads this text by the
            ' current culture's date rules, so that order decides which field is taken as day,
            ' month and year.
            sTarih = yil & "/" & gun & "/" & ay
            sTarih2 = sTarih & " " & saat & ":" & dakika
            ' sFatNo is parsed but not passed on. nZNO is sent only with the per-line record,
            ' while the closing records pass 0.
            sFatNo = Trim(dsatir.Substring(23, 4))
            nZNO = CInt(Trim(dsatir.Substring(35, 6)))

            nMalBedeliNetKDV = CDec(Trim(dsatir.Substring(51, 9)))
            nIskontoTutar = CDec(Trim(dsatir.Substring(60, 12)))

            nIskontoTutar = nIskontoTutar / 100
            ' This is the discount over the amount in columns 51-59. For example, 000000001250
            ' gives 12.50, and 12.50 / 50 = 0.25. A zero in columns 51-59 counts as one piece.
            nIskontoTutarYuzde = If(nMalBedeliNetKDV = 0, nIskontoTutar, nIskontoTutar / nMalBedeliNetKDV)
            nIskontoYuzdeBirim = nIskontoTutarYuzde
            nIskontoBirim = nIskontoTutar

            ' Column 139 holds a single status digit. A blank there trims to "", and CDbl then
            ' throws. Status 4 negates the amount, discount and per-unit discount but not
            ' nIskontoTutarYuzde or nIskontoYuzdeBirim. Digits other than 1 and 4 leave sIslem as
            ' the previous line or the reset left it.
            If CDbl(Trim(dsatir.Substring(139, 1))) = 4 Then
                nMalBedeliNetKDV = -nMalBedeliNetKDV
                nIskontoTutar = -nIskontoTutar
                nIskontoBirim = -nIskontoBirim
                sIslem = 4

            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 1 Then
                sIslem = 3
            End If
            '1 = satış, 2=Z, 3 = iade, 4 = iptal
            ndepo = ndepo + nIskontoBirim

            ' Columns 72-76 are read as the unit price, with no scaling.
            nBirimFiyati = CDec(Trim(dsatir.Substring(72, 5)))

            ' The store code is taken from each line, so a file that mixes store codes tags each
            ' record with its own line's code.
            sMagaza = "D" & Trim(dsatir.Substring(135, 3))


            ' The receipt's line reference is the physical line number held as text. A non-empty
            ' value also arms the receipt-break check for the following lines.
            deneme1 = i1
            '1 = satış, 2=Z, 3 = iade, 4 = iptal
            If CDbl(Trim(dsatir.Substring(139, 1))) = 1 Then
                ' The status digit also picks the payment type: 2 and 3 give "K", and 1 and 4-9
                ' give "P". A 0 keeps the type from the previous line.
                sOdemeTipi = "P" ' NAK
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 2 Then
                sOdemeTipi = "K"
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 3 Then
                sOdemeTipi = "K"
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 4 Then
                sOdemeTipi = "P" ' NAK
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 5 Then
                sOdemeTipi = "P" ' NAK
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 6 Then
                sOdemeTipi = "P" ' NAK
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 7 Then
                sOdemeTipi = "P" ' NAK
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 8 Then
                sOdemeTipi = "P" ' NAK
            ElseIf CDbl(Trim(dsatir.Substring(139, 1))) = 9 Then
                sOdemeTipi = "P" ' NAK

            End If
            ' The per-line record carries the signed column 51-59 amount, the discount values, the
            ' Z number and the "01" symbol id.
            intersatiskayit(dosyasatir, _
                deneme1, _
                sOdemeTipi, _
                nKDVOrani, _
                CDate(sTarih), _
                FisNo, _
                sKasadi, _
                sMagaza, _
                sIslem, _
                nZNO, _
                sBarkod, _
                sStokAdi, _
                KeyCode.sSaticiRumuzu, _
                sZaman, _
                "", _
                0, _
                nMalBedeliNetKDV, _
                nIskontoYuzdeBirim, _
                nIskontoBirim, _
                "", _
                0, _
                0, _
                nIskontoTutarYuzde, _
                nIskontoTutar, _
                sSimgeID, _
                nBirimFiyati, _
                0, _
                CDate(sTarih2), _
                nStatus, _
                sKullanici, _
                CInt(sNakitcase), _
                1)

        End While
        Finally
        ' The readers and dialog are closed even when a conversion throws. The exception then
        ' leaves the method, so the closing records after the loop are not written.
        sr2.Close()
        fm2.Close()
        End Try


        ' This writes the closing pair for the last receipt, which no later receipt-number change
        ' can trigger. It runs even when no line was parsed, using the starting values.
        sNakit = "N"
        sTutar = ndepo
        sIslem = 9
        intersatiskayit(dosyasatir, _
              deneme1, _
              sOdemeTipi, _
              nKDVOrani, _
              CDate(sTarih), _
              FisNo, _
              sKasadi, _
              sMagaza, _
              sIslem, _
              0, _
              "", _
              sStokAdi, _
              KeyCode.sSaticiRumuzu, _
              sZaman, _
              sNakit, _
              sTutar, _
              0, _
              0, _
              0, _
              "", _
              0, _
              0, _
              0, _
              0, _
              "", _
              0, _
              ndepo, _
              CDate(sTarih2), _
              nStatus, _
              sKullanici, _
              CInt(sNakitcase), _
              1)


        ' This is the final type 11 record, again with -1 as its last argument.
        sIslem = 11
        copyCase = True
        intersatiskayit(dosyasatir, _
              deneme1, _
              sOdemeTipi, _
              nKDVOrani, _
              CDate(sTarih), _
              FisNo, _
              sKasadi, _
              sMagaza, _
              sIslem, _
              0, _
              "", _
              sStokAdi, _
              KeyCode.sSaticiRumuzu, _
              sZaman, _
              "", _
              0, _
              0, _
              0, _
              0, _
              "", _
              0, _
              0, _
              0, _
              0, _
              "", _
              0, _
              ndepo, _
              CDate(sTarih2), _
              nStatus, _
              sKullanici, _
              CInt(sNakitcase), _
              CInt(copyCase))
        ' This reset leaves sIslem and ndepo in their starting state.
        sIslem = 3
        ndepo = 0

    End Sub
#End Region

#Region "NCR3570"
    ''' <summary>
    ''' Parses a 78-character-per-line layout. sGramaj supplies a two-character barcode prefix that
    ''' changes how the barcode and quantity are read. sMagaza is replaced from sDepo on each
    ''' processed line.
    ''' </summary>
    Public Sub NCR_satisoku(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer, ByVal sGramaj As String)
        status = False
        Dim sdosya As String
        sdosya = dosya
        Dim sr2, sr3 As System.IO.StreamReader

        ' As in the 140-character reader, sr3 only counts lines, and sr2 parses them and is closed
        ' in the Finally block.
        sr2 = System.IO.File.OpenText(sdosya)
        sr3 = System.IO.File.OpenText(sdosya)

        Dim dosyasatir, _
         deneme1, _
         sZaman, _
         sBarkod, _
         sZNO, _
         sKasadi, _
         sStokID As String

        Dim FisNo, nKDVOrani, nStokID, sIslem As Integer
        Dim sTarih, _
        sTarih2, _
        sOdemeTipi, _
        sSimgeID As String

        Dim nIskontoTutarYuzde, _
   nMalBedeliNetKDVsiz, _
   nIskontoTutar, _
   nBirim, _
   nBirimFiyati, _
   nTutar, _
   ndepo, _
   nIskontoYuzdeBirim, _
   nIskontoBirim, _
   nDongu2, _
   sTutar As Decimal


        Dim i1 As Integer
        Dim sStokAdi, sNakit As String
        Dim satir As String

        ' These values feed the closing records when no S line exists. sSimgeID stays "" for every
        ' record in this layout.
        dosyasatir = ""
        deneme1 = ""
        sZNO = ""
        sKasadi = 0
        sZaman = ""
        FisNo = 0
        sOdemeTipi = "P"
        nKDVOrani = 0
        sTarih = "01/01/1900"
        sTarih2 = "01/01/1900"
        sStokAdi = ""
        sIslem = 3
        nStokID = 0
        sBarkod = ""
        nBirim = 0
        nIskontoTutarYuzde = 0
        nIskontoTutar = 0
        nDongu2 = 0
        nIskontoYuzdeBirim = 0
        nIskontoBirim = 0
        sStokID = "TOP"
        nMalBedeliNetKDVsiz = 0
        nTutar = 0
        ndepo = 0
        sSimgeID = ""
        sNakit = "NAK"
        sTutar = 0


        Dim copyCase As Boolean = True
        Dim sipariscase As Boolean = False
        Dim sNakitcase As Boolean = False
        ' viewDataCase is set again on every S line from that line's barcode, so it never carries
        ' over between lines.
        Dim viewDataCase As Boolean = False

        nBirimFiyati = 0
        Dim say As Integer = 0
        i1 = 0


        ' This pass only counts lines of exactly 78 characters for the wait dialog. The second
        ' pass reads every line and skips a shorter one.
        While sr3.Peek > -1
            satir = sr3.ReadLine()
            Try
                If Len(satir) = 78 Then
                    i1 = i1 + 1

                    say = say + 1
                End If

            Catch err As Exception
                XtraMessageBox.Show(dosya.ToString + Sorgu_sDil("İsimli Dosyada ", sDil) & say & Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", sDil), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)

            End Try
        End While
        sr3.Close()

        ' The dialog shows the count of 78-character lines. i1 restarts to number every physical
        ' line in the parsing pass.
        Dim fm2 As New brkdutil.WaitDlgFrm("Toplam Satır :" & i1)
        i1 = 0

        Dim oCmd As New OleDbCommand
        Dim oConnx As New OleDbConnection
        oConnx.ConnectionString = AppYazarKasa.connection
        oCmd.CommandTimeout = 0
        oCmd.Connection = oConnx

        Dim dsatir As String
        Try
        While sr2.Peek > -1


            i1 = i1 + 1
            dsatir = sr2.ReadLine()

            ' AndAlso makes the length test run first, so Substring(32, 1) is never reached on a
            ' short line. Lines that fail this test only advance i1 and never trigger a receipt
            ' break.
            If Len(dsatir) >= 78 AndAlso Trim(dsatir.Substring(32, 1)) = "S" Then

                ' The receipt number is in columns 23-26, and the break is only checked on "S"
                ' lines. deneme1 stays empty until an S line is read, which keeps the first S
                ' line from flushing the starting values.
                If Not (FisNo = CDbl(Trim(dsatir.Substring(23, 4)))) And deneme1 <> "" Then


                    ' The closing pair uses the previous S line's receipt values, because they are
                    ' written before this line's fields overwrite them.
                    sNakit = "N"

                    sTutar = ndepo
                    sIslem = 9
                    intersatiskayit(dosyasatir, _
                          deneme1, _
                          sOdemeTipi, _
                          nKDVOrani, _
                          CDate(sTarih), _
                          FisNo, _
                          sKasadi, _
                          sMagaza, _
                          sIslem, _
                          0, _
                          "", _
                          sStokAdi, _
                          KeyCode.sSaticiRumuzu, _
                          sZaman, _
                          sNakit, _
                          sTutar, _
                          0, _
                          0, _
                          0, _
                          "", _
                          0, _
                          0, _
                          0, _
                          0, _
                          "", _
                          0, _
                          ndepo, _
                          CDate(sTarih2), _
                          nStatus, _
                          sKullanici, _
                          CInt(sNakitcase), _
                          1)


                    ' The second closing record for the previous receipt is flagged by
                    ' CInt(copyCase), which is -1.
                    sIslem = 11
                    copyCase = True
                    intersatiskayit(dosyasatir, _
                          deneme1, _
                          sOdemeTipi, _
                          nKDVOrani, _
                          CDate(sTarih), _
                          FisNo, _
                          sKasadi, _
                          sMagaza, _
                          sIslem, _
                          0, _
                          "", _
                          sStokAdi, _
                          KeyCode.sSaticiRumuzu, _
                          sZaman, _
                          "", _
                          0, _
                          0, _
                          0, _
                          0, _
                          "", _
                          0, _
                          0, _
                          0, _
                          0, _
                          "", _
                          0, _
                          ndepo, _
                          CDate(sTarih2), _
                          nStatus, _
                          sKullanici, _
                          CInt(sNakitcase), _
                          CInt(copyCase))
                    ' Resetting starts the next receipt as type 3 with an empty total.
                    sIslem = 3
                    ndepo = 0
                End If

                ' Columns 23-26 give the receipt number. The key has no store part, so "0042"
                ' gives "D0042".
                FisNo = CInt(Trim(dsatir.Substring(23, 4)))
                dosyasatir = "D" & Trim(dsatir.Substring(23, 4))


                ' Columns 5-7 hold the value passed as sZaman.
                sZaman = Trim(dsatir.Substring(5, 3))
                Dim gun, ay, yil, saat, dakika As String

                ay = ""
                gun = ""
                yil = ""
                saat = ""
                dakika = ""

                ' ay gets "20" in front of columns 9-10, so "15" becomes "2015". This puts a
                ' four-character value last in sTarih, as in the 140-character layout.
                ay = "20" & Trim(dsatir.Substring(9, 2))
                gun = Trim(dsatir.Substring(11, 2))
                yil = Trim(dsatir.Substring(13, 2))
                saat = Trim(dsatir.Substring(16, 2))
                dakika = Trim(dsatir.Substring(18, 2))


                sTarih = yil & "/" & gun & "/" & ay
                sTarih2 = sTarih & " " & saat & ":" & dakika
                ' sZNO is read from columns 28-30 but not passed on, and every record here gets
                ' nStokID in the slot used for the Z number.
                sZNO = Trim(dsatir.Substring(28, 3))


                ' Columns 43-58 hold the barcode, trimmed of padding.
                sBarkod = Trim(dsatir.Substring(43, 16))


                ' A barcode longer than 6 characters whose first two match the first two of
                ' sGramaj is cut to the 5 characters from position 2. For example, with
                ' sGramaj "27", "2712345001234" becomes "12345". viewDataCase then selects the
                ' other quantity field.
                If sBarkod.Length > 6 Then
                    If Trim(sBarkod.Substring(0, 2)) = Microsoft.VisualBasic.Left(sGramaj, 2) Then
                        sBarkod = Trim(sBarkod.Substring(2, 5))

                        viewDataCase = True
                    Else
                        viewDataCase = False
                    End If
                Else
                    viewDataCase = False
                End If

                ' The looked-up id is cut to its last six characters. For example, 1234567 becomes
                ' 234567, and an id of six digits or fewer is unchanged.
                nStokID = CInt(KeyCode.sorgu_nStokID(sBarkod))

                nStokID = CInt(Microsoft.VisualBasic.Right(nStokID.ToString, 6))

                sBarkod = sBarkod
                Dim miktar1 As String
                ' Columns 62-67 are read only to test their last two characters.
                miktar1 = Trim(dsatir.Substring(62, 6))

                ' When columns 62-67 end in "10", a barcode cut by sGramaj reads the quantity
                ' from columns 62-67, and any other reads columns 60-63. Otherwise the line
                ' is one piece.
                nBirim = 1
                If Microsoft.VisualBasic.Right(miktar1, 2) = "10" Then
                    If Not viewDataCase Then
                        nBirim = CDec(Trim(dsatir.Substring(60, 4)))

                    Else
                        nBirim = CDec(Trim(dsatir.Substring(62, 6)))


                    End If
                Else

                End If

                ' Columns 69-77 hold the amount scaled by 100. For example, with "000001500" and
                ' three pieces it becomes 15.00 and 5.00 per piece. A quantity field of zeros
                ' makes this Decimal division throw.
                nIskontoTutar = CDec(Trim(dsatir.Substring(69, 9)))
                nIskontoTutar = nIskontoTutar / 100
                nIskontoTutarYuzde = nIskontoTutar / nBirim
                nIskontoYuzdeBirim = nIskontoTutarYuzde
                nIskontoBirim = nIskontoTutar

                ' Column 59 carries the sign. "-" negates the quantity and amounts and sets type
                ' 4, while "+" sets type 3. A blank trims to "" and keeps the previous type.
                If Trim(dsatir.Substring(59, 1)) = "-" Then
                    nBirim = -nBirim
                    nIskontoTutar = -nIskontoTutar
                    nIskontoBirim = -nIskontoBirim
                    sIslem = 4
                ElseIf Trim(dsatir.Substring(59, 1)) = "+" Then
                    sIslem = 3
                End If
                '1 = satış, 2=Z, 3 = iade, 4 = iptal
                ndepo = ndepo + nIskontoBirim

                ' No unit price is read in this layout.
                nBirimFiyati = 0

                ' The store comes from sDepo rather than from the file, so every record from this
                ' file gets the same store.
                sMagaza = sDepo

                ' The physical line number becomes the line reference and arms the receipt-break
                ' check.
                deneme1 = i1

                ' Each line is recorded with payment type "P".
                sOdemeTipi = "P"

                ' Unlike the 140-character layout, each record carries the looked-up stock id, the
                ' barcode and the signed quantity in the amount slot.
                intersatiskayit(dosyasatir, _
                    deneme1, _
                    sOdemeTipi, _
                    nKDVOrani, _
                    CDate(sTarih), _
                    FisNo, _
                    sKasadi, _
                    sMagaza, _
                    sIslem, _
                    nStokID, _
                    sBarkod, _
                    sStokAdi, _
                    KeyCode.sSaticiRumuzu, _
                    sZaman, _
                    "", _
                    0, _
                    nBirim, _
                    nIskontoYuzdeBirim, _
                    nIskontoBirim, _
                    "", _
                    0, _
                    0, _
                    nIskontoTutarYuzde, _
                    nIskontoTutar, _
                    sSimgeID, _
                    nBirimFiyati, _
                    0, _
                    CDate(sTarih2), _
                    nStatus, _
                    sKullanici, _
                    CInt(sNakitcase), _
                    1)

            End If


        End While
        Finally
        ' The readers and dialog are closed even on a parse error, and the error then skips the
        ' closing records below.
        sr2.Close()
        fm2.Close()
        End Try


        ' This writes the closing cash record for the last receipt, or for the starting values
        ' when no S line was found.
        sNakit = "N"
        sTutar = ndepo
        sIslem = 9
        intersatiskayit(dosyasatir, _
              deneme1, _
              sOdemeTipi, _
              nKDVOrani, _
              CDate(sTarih), _
              FisNo, _
              sKasadi, _
              sMagaza, _
              sIslem, _
              0, _
              "", _
              sStokAdi, _
              KeyCode.sSaticiRumuzu, _
              sZaman, _
              sNakit, _
              sTutar, _
              0, _
              0, _
              0, _
              "", _
              0, _
              0, _
              0, _
              0, _
              "", _
              0, _
              ndepo, _
              CDate(sTarih2), _
              nStatus, _
              sKullanici, _
              CInt(sNakitcase), _
              1)


        ' This is the final type 11 record, with -1 as its last argument.
        sIslem = 11
        copyCase = True
        intersatiskayit(dosyasatir, _
              deneme1, _
              sOdemeTipi, _
              nKDVOrani, _
              CDate(sTarih), _
              FisNo, _
              sKasadi, _
              sMagaza, _
              sIslem, _
              0, _
              "", _
              sStokAdi, _
              KeyCode.sSaticiRumuzu, _
              sZaman, _
              "", _
              0, _
              0, _
              0, _
              0, _
              "", _
              0, _
              0, _
              0, _
              0, _
              "", _
              0, _
              ndepo, _
              CDate(sTarih2), _
              nStatus, _
              sKullanici, _
              CInt(sNakitcase), _
              CInt(copyCase))
        ' This reset returns sIslem and ndepo to their starting state.
        sIslem = 3
        ndepo = 0

    End Sub

#End Region


End Class
