' Imports a cash-register sales text file of fixed 40-character records into the database through
' intersatisoku, a member of the partial AppYazarKasa class. The file is read twice: a first pass
' counts item lines of types 4 and 5 and notes whether any type 38 line exists, and a second pass
' dispatches each line on the two-character type at columns 9-10. Header records set receipt state
' kept in local variables, while item, discount, payment and closing records are written with
' intersatiskayit. Later records rewrite earlier rows, the receipt header or its total through the
' intersatiskayit_*_degistir methods. Values carry from line to line, so each record is read
' against the state left by the lines before it, and the file's record order matters.
Imports System.IO

Imports System.Data.OleDb
Imports DevExpress.XtraEditors

Partial Public Class AppYazarKasa

    Private status
    ''' <summary>
    ''' Reads the file at dosya and writes its receipts. When kasa is "escort", every amount taken
    ''' from the file is divided by 100, so "0000001500" becomes 15. sMagaza is prefixed to each
    ''' receipt number. nStatus is the status used until the first type 30 line and is set back to 1
    ''' after each one. nIslem = 2 enables the whole-receipt discount case of type 6 lines.
    ''' </summary>
    Public Sub intersatisoku(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer)

        status = False
        Dim dosya_txt = dosya
        Dim sr As StreamReader
        Dim srindex As StreamReader
        Dim sFisNo As String = ""
        Dim satirno As String = ""
        Dim sOncekiSatirNo As String = ""
        ' Assigning 0 to a String gives "0", which the type 11 branch treats the same as no
        ' customer code.
        Dim sarticlekodu As String = 0
        Dim sbaslik_kodu As String = ""
        Dim sbelgeno As Integer = 0
        Dim sfis_tipi As String = "P"
        Dim nislem_tur As Integer = 0
        ' Placeholder date and time, passed to every write until a type 3 line supplies real
        ' values.
        Dim dtarihi As String = "01/01/1900"
        Dim dsaati As String = "01/01/1900"
        Dim dFisTarihi As String = ""
        Dim sPromosyonNo As String = ""
        Dim nOdemeTur As Integer = 3
        Dim nUyeNo As Integer = 0
        Dim sstokadi As String = ""
        Dim n_barkodu As String = ""

        Dim nMiktari As Decimal = 0
        Dim nTutar As Decimal = 0
        Dim nTutari As Decimal = 0
        ' Running signed sum of the line amounts of the current receipt. Header lines and payment
        ' lines (types 9 and 10) reset it to zero, and types 6, 8 and 10 read it.
        Dim nIskonto_hepsifis As Decimal = 0
        Dim nOncekiMiktar As Decimal = 0
        Dim nMaliyet As Decimal = 0

        Dim nKur1 As Decimal = 0
        Dim nKur2 As Decimal = 0

        Dim snavehadi As String = "TOP"
        Dim nIskontoYuzde As Decimal = 0
        Dim nIskontoTutar As Decimal = 0
        Dim nTopIslemCiro As Decimal = 0

        Dim nBirimKodu As String = "01"
        Dim sinterface_kodu As String = "NAK"
        Dim nOdemeTutari As Decimal = 0
        ' Flag passed to the header and type 11 writes. Each type 30 and type 11 line ends by
        ' restoring it to True.
        Dim nTopIslem As Boolean = True
        ' Set by the first pass when the file has any type 38 line. When True, items are written
        ' at the type 38 line that follows them instead of at their own 4, 5 or 25 line.
        Dim nTopIslemKontrol As Boolean = False
        ' Becomes True when a type 6 discount equals the whole receipt total. Types 8 and 10 then
        ' use the running sum instead of the amount on their line.
        Dim nToplamYapildi As Boolean = False
        Dim nKysSyc As Integer = 0
        Dim nToplamKontrol As Integer = 0
        ' dosyayı açıyoruz
        sr = File.OpenText(dosya_txt)
        ' A second reader over the same file feeds only the counting pass, so sr stays at the
        ' start for the import pass.
        srindex = File.OpenText(dosya_txt)

        While srindex.Peek() > -1
            Dim txttarih
            Dim slineindex As String = srindex.ReadLine()
            ' Mid is 1-based, so Mid(s, 9, 2) is characters 9-10, the same field as Substring(8,
            ' 2). On a short line it returns a shorter or empty string instead of raising.
            txttarih = Trim(Mid(slineindex, 9, 2)) 'record type
            ' 1-based line number, used only in the warning below.
            nKysSyc = nKysSyc + 1
            Try
                ' The string is converted to a number for the comparison, so "04" and " 4" both
                ' match 4. A non-numeric type raises, and the Catch reports that line and
                ' continues with the next.
                If txttarih = 4 Then
                    nToplamKontrol = nToplamKontrol + 1
                ElseIf txttarih = 5 Then
                    nToplamKontrol = nToplamKontrol + 1
                ElseIf txttarih = 38 Then
                    nTopIslemKontrol = True
                End If

            Catch ex As Exception
                XtraMessageBox.Show(dosya.ToString & KeyCode.Sorgu_sDil("İsimli Dosyada ", KeyCode.sDil) & nKysSyc & KeyCode.Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try
        End While
        srindex.Close()

        ' The dialog shows the number of item lines of types 4 and 5. After that the counter is
        ' reset and reused to number the written rows.
        Dim waitdlg As New brkdutil.WaitDlgFrm("Toplam Satır :" & nToplamKontrol)
        nToplamKontrol = 0
        Dim cmd As New OleDbCommand
        Dim cnn As New OleDbConnection
        cnn.ConnectionString = connection
        ' A timeout of zero lets a command wait without limit.
        cmd.CommandTimeout = 0
        cmd.Connection = cnn
        While sr.Peek() > -1
            Dim tarih
            Dim line As String
            ' The counter also rises once for every line read, so the row numbers given to writes
            ' are unique and increasing within the file, but not consecutive.
            nToplamKontrol = nToplamKontrol + 1
            line = sr.ReadLine()

            tarih = Trim(Mid(line, 9, 2)) 'record type

            ' Only 40-character lines with a numeric type are imported, which keeps every fixed
            ' offset below, up to Substring(39, 1), inside the line.
            If line.Length = 40 And IsNumeric(tarih) Then
                ' Types 1, 2, 24 and 21 start a receipt. They differ only in sfis_tipi ("P" for 1
                ' and 24, "K" for 2 and 21) and nislem_tur (0 for 1 and 2, 1 for 24 and 21). Each
                ' also clears the running sum and the whole-discount flag.
                If tarih = 1 Then
                    nIskonto_hepsifis = 0

                    nToplamYapildi = False

                    ' The receipt number is the store prefix plus characters 29-32. The document
                    ' number read next starts at the same column but takes six characters.
                    sFisNo = sMagaza & Trim(line.Substring(28, 4))
                    sbaslik_kodu = Trim(line.Substring(15, 3))

                    ' Characters 29-34 are converted implicitly to Integer, so a non-numeric field
                    ' raises an exception that is not handled in this method.
                    sbelgeno = Trim(line.Substring(28, 6))
                    sfis_tipi = "P"
                    nislem_tur = 0
                    ' Characters 24-27 are kept as text and passed unchanged with every write for
                    ' this receipt.
                    dFisTarihi = Trim(line.Substring(23, 4))
                    sPromosyonNo = ""
                Else
                    If tarih = 2 Then
                        nIskonto_hepsifis = 0

                        nToplamYapildi = False

                        sFisNo = sMagaza & Trim(line.Substring(28, 4))
                        sbaslik_kodu = Trim(line.Substring(15, 3))
                        sbelgeno = Trim(line.Substring(28, 6))
                        sfis_tipi = "K"
                        nislem_tur = 0
                        dFisTarihi = Trim(line.Substring(23, 4))
                        sPromosyonNo = ""
                    Else
                        If tarih = 24 Then
                            nIskonto_hepsifis = 0
                            nToplamYapildi = False

                            nislem_tur = 1
                            sFisNo = sMagaza & Trim(line.Substring(28, 4))
                            sbaslik_kodu = Trim(line.Substring(15, 3))

                            sbelgeno = Trim(line.Substring(28, 6))
                            sfis_tipi = "P"
                            nislem_tur = 1
                            dFisTarihi = Trim(line.Substring(23, 4))
                            sPromosyonNo = ""
                        Else
                            If tarih = 21 Then
                                nIskonto_hepsifis = 0

                                nToplamYapildi = False

                                nislem_tur = 1
                                sFisNo = sMagaza & Trim(line.Substring(28, 4))
                                sbaslik_kodu = Trim(line.Substring(15, 3))

                                sbelgeno = Trim(line.Substring(28, 6))
                                sfis_tipi = "K"
                                nislem_tur = 1
                                dFisTarihi = Trim(line.Substring(23, 4))
                                sPromosyonNo = ""
                            Else
                                If tarih = 22 Then
                                    ' Type 22 sets the promotion number for the later lines of the
                                    ' receipt. The next header clears it.
                                    sPromosyonNo = Trim(line.Substring(15, 4))
                                Else
                                    If tarih = 3 Then
                                        ' Type 3 gives the date (characters 16-25) and the time
                                        ' (characters 29-36). dsaati joins them with a space.
                                        dtarihi = Trim(line.Substring(15, 10))
                                        dsaati = dtarihi + " " + Trim(line.Substring(28, 8))
                                    Else
                                        If tarih = 4 Then
                                            ' Type 4 is a sale line: quantity in characters 16-21,
                                            ' a number in 22-27, unit code in 29-30, and line
                                            ' amount in 31-40.
                                            nUyeNo = Trim(line.Substring(21, 6))

                                            nMiktari = Trim(line.Substring(15, 6))
                                            ' A zero quantity is replaced by 0.01 so that the
                                            ' unit-price division below cannot divide by zero.
                                            If nMiktari = 0 Then
                                                nMiktari = 0.01
                                            End If
                                            nTutari = Trim(line.Substring(30, 10))
                                            ' For quantity "000002" and amount "0000001500" with
                                            ' an "escort" register, nTutari is 1500 and nTutar is
                                            ' 750 before scaling, then 15 and 7.5 after. The
                                            ' quantity itself is never scaled.
                                            nTutar = nTutari / nMiktari
                                            If kasa = "escort" Then
                                                nTutari = nTutari / 100
                                                nTutar = nTutar / 100
                                            End If

                                            nBirimKodu = Trim(line.Substring(28, 2)) 'adet 02 kg 01

                                            nOdemeTur = 3

                                            ' Without type 38 lines in the file, the item row is
                                            ' written here. Otherwise only the values are kept for
                                            ' the type 38 line that follows.
                                            If nTopIslemKontrol = False Then
                                                nToplamKontrol = nToplamKontrol + 1
                                                satirno = nToplamKontrol
                                                sOncekiSatirNo = satirno

                                                sstokadi = ""
                                                ' nOncekiMiktar receives the unit price and nMaliyet
                                                ' the line amount. sOncekiSatirNo records which row
                                                ' a later SNS discount must rewrite.
                                                nOncekiMiktar = nTutar
                                                nMaliyet = nTutari

                                                intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, nUyeNo, sstokadi, dFisTarihi, sPromosyonNo, sbaslik_kodu, n_barkodu, 0, nMiktari, nOncekiMiktar, nMaliyet, "", 0, 0, nTutar, nTutari, nBirimKodu, nKur1, nKur2, dsaati, nStatus, sKullanici, nToplamYapildi, 1)
                                            End If

                                            ' Adds even when the row was not written here, so the
                                            ' running sum covers all item lines of the receipt.
                                            nIskonto_hepsifis = nIskonto_hepsifis + nTutari
                                        Else
                                            ' Type 5 reads the same fields as type 4. Quantity,
                                            ' unit price and amount are then negated, so the row
                                            ' and the running sum carry negative values, and
                                            ' nOdemeTur is 4.
                                            If tarih = 5 Then
                                                nUyeNo = Trim(line.Substring(21, 6))

                                                nMiktari = Trim(line.Substring(15, 6))
                                                If nMiktari = 0 Then
                                                    nMiktari = 0.01
                                                End If
                                                nTutari = Trim(line.Substring(30, 10))
                                                nTutar = nTutari / nMiktari
                                                If kasa = "escort" Then
                                                    nTutari = nTutari / 100
                                                    nTutar = nTutar / 100
                                                End If
                                                nMiktari = nMiktari * -1
                                                nTutar = nTutar * -1
                                                nTutari = nTutari * -1


                                                nBirimKodu = Trim(line.Substring(28, 2)) 'adet 02 kg 01

                                                nOdemeTur = 4

                                                If nTopIslemKontrol = False Then
                                                    nToplamKontrol = nToplamKontrol + 1
                                                    satirno = nToplamKontrol
                                                    sOncekiSatirNo = satirno

                                                    sstokadi = ""
                                                    nOncekiMiktar = nTutar
                                                    nMaliyet = nTutari

                                                    intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, nUyeNo, sstokadi, dFisTarihi, sPromosyonNo, sbaslik_kodu, n_barkodu, 0, nMiktari, nOncekiMiktar, nMaliyet, "", 0, 0, nTutar, nTutari, nBirimKodu, nKur1, nKur2, dsaati, nStatus, sKullanici, nToplamYapildi, 1)
                                                End If

                                                nIskonto_hepsifis = nIskonto_hepsifis + nTutari
                                            Else
                                                ' Type 25 is handled exactly like type 5.
                                                If tarih = 25 Then
                                                    nUyeNo = Trim(line.Substring(21, 6))

                                                    nMiktari = Trim(line.Substring(15, 6))
                                                    If nMiktari = 0 Then
                                                        nMiktari = 0.01
                                                    End If
                                                    nTutari = Trim(line.Substring(30, 10))
                                                    nTutar = nTutari / nMiktari
                                                    If kasa = "escort" Then
                                                        nTutari = nTutari / 100
                                                        nTutar = nTutar / 100
                                                    End If
                                                    nMiktari = nMiktari * -1
                                                    nTutar = nTutar * -1
                                                    nTutari = nTutari * -1


                                                    nBirimKodu = Trim(line.Substring(28, 2)) 'adet 02 kg 01

                                                    nOdemeTur = 4

                                                    If nTopIslemKontrol = False Then
                                                        nToplamKontrol = nToplamKontrol + 1
                                                        satirno = nToplamKontrol
                                                        sOncekiSatirNo = satirno

                                                        sstokadi = ""
                                                        nOncekiMiktar = nTutar
                                                        nMaliyet = nTutari

                                                        intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, nUyeNo, sstokadi, dFisTarihi, sPromosyonNo, sbaslik_kodu, n_barkodu, 0, nMiktari, nOncekiMiktar, nMaliyet, "", 0, 0, nTutar, nTutari, nBirimKodu, nKur1, nKur2, dsaati, nStatus, sKullanici, nToplamYapildi, 1)
                                                    End If

                                                    nIskonto_hepsifis = nIskonto_hepsifis + nTutari
                                                Else
                                                    If tarih = 38 Then
                                                        ' The item name is built from characters 16-27 and
                                                        ' 29-40, joined without a space. The row uses
                                                        ' whatever quantity and amounts the last 4, 5 or 25
                                                        ' line left.
                                                        sstokadi = Trim(line.Substring(15, 12))
                                                        sstokadi = sstokadi + Trim(line.Substring(28, 12))
                                                        ' The row number is taken even when nothing is
                                                        ' written. This happens when the first pass found no
                                                        ' type 38 line, which cannot occur while this branch
                                                        ' runs.
                                                        nToplamKontrol = nToplamKontrol + 1
                                                        satirno = nToplamKontrol
                                                        sOncekiSatirNo = satirno
                                                        nOncekiMiktar = nTutar
                                                        nMaliyet = nTutari
                                                        If nTopIslemKontrol = True Then
                                                            intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, nUyeNo, sstokadi, dFisTarihi, sPromosyonNo, sbaslik_kodu, n_barkodu, 0, nMiktari, nOncekiMiktar, nMaliyet, "", 0, 0, nTutar, nTutari, nBirimKodu, nKur1, nKur2, dsaati, nStatus, sKullanici, nToplamYapildi, 1)
                                                        End If


                                                    Else
                                                        If tarih = 6 Then
                                                            ' Type 6 is a discount: a three-character kind in
                                                            ' characters 16-18, a percentage in 26-27 ("--"
                                                            ' meaning none), and an amount in 31-40.
                                                            snavehadi = Trim(line.Substring(15, 3))
                                                            If Trim(line.Substring(25, 2)) = "--" Then
                                                                nIskontoYuzde = 0
                                                            Else
                                                                nIskontoYuzde = Trim(line.Substring(25, 2))
                                                            End If
                                                            ' A row number is taken before the branch below. The
                                                            ' SNS case rewrites sOncekiSatirNo instead, so this
                                                            ' number is not written there.
                                                            nToplamKontrol = nToplamKontrol + 1
                                                            satirno = nToplamKontrol
                                                            nIskontoTutar = Trim(line.Substring(30, 10))

                                                            If kasa = "escort" Then
                                                                nIskontoTutar = nIskontoTutar / 100
                                                            End If

                                                            nOdemeTur = 6

                                                            ' Example: two items of 10 and 5 give a running sum
                                                            ' of 15. A discount line of 15 with nIslem = 2 is
                                                            ' then treated as covering the whole receipt: the
                                                            ' flag is set and the receipt total is rewritten
                                                            ' instead of a discount row being added.
                                                            If nIskontoTutar = nIskonto_hepsifis And nIslem = 2 Then

                                                                nToplamYapildi = True
                                                                nTopIslemCiro = nIskonto_hepsifis
                                                                nToplamKontrol = nToplamKontrol + 1
                                                                satirno = nToplamKontrol

                                                                sinterface_kodu = "TOP"
                                                                nOdemeTutari = 0
                                                                nOdemeTur = 8

                                                                If nislem_tur = 1 Then
                                                                    ' Receipts started by type 21 or 24 store this total
                                                                    ' as a negative amount.
                                                                    nTopIslemCiro = nTopIslemCiro * -1
                                                                End If

                                                                intersatiskayit_toplam_degistir(sfis_tipi, nislem_tur, dtarihi, sbelgeno, dFisTarihi, sbaslik_kodu, nTopIslemCiro, sKullanici, nToplamYapildi)


                                                            Else
                                                                nToplamYapildi = False
                                                                ' An SNS discount rewrites the previous item row.
                                                                ' Any other kind is written as a separate row
                                                                ' carrying only the discount values.
                                                                If snavehadi = "SNS" Then


                                                                    Dim last_tutar As Decimal = nTutar
                                                                    Dim last_tutari As Decimal = nTutari

                                                                    ' Example: a line amount of 20 with a discount of 5
                                                                    ' gives a new amount of 15, a unit price of 15
                                                                    ' divided by the quantity, and a percentage of 5 /
                                                                    ' 20 × 100 = 25, since nMaliyet still holds that
                                                                    ' item's amount.
                                                                    nTutari = nTutari - nIskontoTutar
                                                                    nTutar = nTutari / nMiktari
                                                                    nIskontoYuzde = (nIskontoTutar / nMaliyet) * 100
                                                                    intersatiskayit_degistir(sFisNo, sOncekiSatirNo, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, 0, "", dFisTarihi, sbaslik_kodu, n_barkodu, 0, 0, 0, 0, snavehadi, nIskontoYuzde, nIskontoTutar, nTutar, nTutari, "", nKur1, nKur2, dsaati, nStatus, sKullanici, nToplamYapildi, 1)

                                                                    ' Restores the item values so that a type 38 line
                                                                    ' after the discount still sees the undiscounted
                                                                    ' amounts. The running sum is never reduced by the
                                                                    ' discount.
                                                                    nTutar = last_tutar
                                                                    nTutari = last_tutari


                                                                    ' Clears the discount state so that it does not
                                                                    ' carry into the next line.
                                                                    nIskontoYuzde = 0
                                                                    nIskontoTutar = 0
                                                                    snavehadi = ""


                                                                Else
                                                                    intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, 0, "", dFisTarihi, sPromosyonNo, sbaslik_kodu, n_barkodu, 0, 0, 0, 0, snavehadi, nIskontoYuzde, nIskontoTutar, 0, 0, "", nKur1, nKur2, dsaati, nStatus, sKullanici, nToplamYapildi, 1)
                                                                End If
                                                            End If

                                                        Else
                                                            If tarih = 8 Then

                                                                ' Type 8 is the receipt total. After a whole-receipt
                                                                ' discount, only the running sum is taken as the
                                                                ' total and nothing is written. Otherwise the total
                                                                ' from characters 31-40 rewrites the receipt total.
                                                                If nToplamYapildi = True Then
                                                                    nTopIslemCiro = nIskonto_hepsifis
                                                                Else
                                                                    nTopIslemCiro = Trim(line.Substring(30, 10))

                                                                    If kasa = "escort" Then
                                                                        nTopIslemCiro = nTopIslemCiro / 100
                                                                    End If

                                                                    nToplamKontrol = nToplamKontrol + 1
                                                                    satirno = nToplamKontrol

                                                                    sinterface_kodu = "TOP"
                                                                    nOdemeTutari = 0
                                                                    nOdemeTur = 8

                                                                    intersatiskayit_toplam_degistir(sfis_tipi, nislem_tur, dtarihi, sbelgeno, dFisTarihi, sbaslik_kodu, nTopIslemCiro, sKullanici, nToplamYapildi)
                                                                End If

                                                            Else
                                                                If tarih = 9 Then
                                                                    ' Type 9 is a payment. The payment code is the
                                                                    ' single character 12, which lies inside the type
                                                                    ' field's neighbourhood and not in the usual data
                                                                    ' columns.
                                                                    sinterface_kodu = Trim(line.Substring(11, 1))
                                                                    nOdemeTutari = Trim(line.Substring(30, 10))
                                                                    If nislem_tur = 1 Then
                                                                        nOdemeTutari = nOdemeTutari * -1
                                                                        ' For return receipts (nislem_tur 1), the payment is
                                                                        ' negated and the carried total is forced negative,
                                                                        ' whatever sign it had.
                                                                        nTopIslemCiro = -Math.Abs(nTopIslemCiro)
                                                                    End If

                                                                    If kasa = "escort" Then
                                                                        nOdemeTutari = nOdemeTutari / 100
                                                                    End If

                                                                    nToplamKontrol = nToplamKontrol + 1
                                                                    satirno = nToplamKontrol
                                                                    nOdemeTur = 9
                                                                    ' The payment code goes where item writes pass the
                                                                    ' barcode, and the carried receipt total goes where
                                                                    ' other writes pass nKur2.
                                                                    intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, 0, "", dFisTarihi, sPromosyonNo, sbaslik_kodu, sinterface_kodu, nOdemeTutari, 0, 0, 0, "", 0, 0, 0, 0, "", nKur1, nTopIslemCiro, dsaati, nStatus, sKullanici, nToplamYapildi, 1)
                                                                    ' Clearing after a payment means a second payment
                                                                    ' line on the same receipt cannot reuse the item
                                                                    ' sum.
                                                                    nIskonto_hepsifis = 0
                                                                Else
                                                                    If tarih = 10 Then
                                                                        ' Type 10 is a payment with a two-character code in
                                                                        ' characters 26-27.
                                                                        sinterface_kodu = Trim(line.Substring(25, 2))
                                                                        If nToplamYapildi = True Then
                                                                            ' After a whole-receipt discount, the payment equals
                                                                            ' the running sum. That sum is already scaled, so
                                                                            ' the "escort" division below only applies to an
                                                                            ' amount read from the line.
                                                                            nOdemeTutari = nIskonto_hepsifis
                                                                        Else
                                                                            nOdemeTutari = Trim(line.Substring(30, 10))

                                                                        End If

                                                                        If kasa = "escort" And nToplamYapildi = False Then
                                                                            nOdemeTutari = nOdemeTutari / 100
                                                                        End If

                                                                        If nislem_tur = 1 Then
                                                                            nOdemeTutari = nOdemeTutari * -1
                                                                            nTopIslemCiro = -Math.Abs(nTopIslemCiro)
                                                                        End If
                                                                        nToplamKontrol = nToplamKontrol + 1
                                                                        satirno = nToplamKontrol
                                                                        nOdemeTur = 10
                                                                        intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, 0, "", dFisTarihi, sPromosyonNo, sbaslik_kodu, sinterface_kodu, nOdemeTutari, 0, 0, 0, "", 0, 0, 0, 0, "", nKur1, nTopIslemCiro, dsaati, nStatus, sKullanici, nToplamYapildi, 1)

                                                                        nIskonto_hepsifis = 0
                                                                    Else
                                                                        If tarih = 30 Then
                                                                            ' Type 30 closes the receipt. Character 27 sets the
                                                                            ' status: blank gives 1, "0" or "1" give 2, and "2"
                                                                            ' gives 3. Any other character keeps the current
                                                                            ' nStatus.
                                                                            If Trim(line.Substring(26, 1)) = "" Then
                                                                                nStatus = 1
                                                                            Else
                                                                                If Trim(line.Substring(26, 1)) = "0" Then
                                                                                    nStatus = 2
                                                                                Else
                                                                                    If Trim(line.Substring(26, 1)) = "1" Then
                                                                                        nStatus = 2
                                                                                    Else
                                                                                        If Trim(line.Substring(26, 1)) = "2" Then
                                                                                            nStatus = 3
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If

                                                                            ' The closing total from characters 31-40 rewrites
                                                                            ' the header and the receipt total, and is then
                                                                            ' written as a closing row with nOdemeTur 30.
                                                                            nTopIslemCiro = Trim(line.Substring(30, 10))
                                                                            If kasa = "escort" Then
                                                                                nTopIslemCiro = nTopIslemCiro / 100
                                                                            End If

                                                                            nToplamKontrol = nToplamKontrol + 1
                                                                            satirno = nToplamKontrol
                                                                            nOdemeTur = 30

                                                                            intersatiskayit_baslik_degistir(sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, dFisTarihi, sbaslik_kodu, nStatus, sKullanici, nToplamYapildi, nTopIslem)
                                                                            intersatiskayit_toplam_degistir(sfis_tipi, nislem_tur, dtarihi, sbelgeno, dFisTarihi, sbaslik_kodu, nTopIslemCiro, sKullanici, nToplamYapildi)
                                                                            intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, 0, "", dFisTarihi, sPromosyonNo, sbaslik_kodu, n_barkodu, 0, 0, 0, 0, "", 0, 0, 0, 0, "", nKur1, nTopIslemCiro, dsaati, nStatus, sKullanici, nToplamYapildi, 1)

                                                                            ' The customer code, flag and status are reset so
                                                                            ' that they do not carry into the next receipt.
                                                                            sarticlekodu = ""
                                                                            nTopIslem = True
                                                                            nStatus = 1
                                                                        Else
                                                                            If tarih = 11 Then
                                                                                ' Type 11 is the customer line: a card number from
                                                                                ' characters 16-27 and 29-36.
                                                                                sarticlekodu = Trim(line.Substring(15, 12))
                                                                                sarticlekodu = sarticlekodu + Trim(line.Substring(28, 8))
                                                                                If Len(sarticlekodu.ToString) > 5 Then
                                                                                    ' A value longer than five characters is taken as a
                                                                                    ' card number and replaced by the result of a
                                                                                    ' customer lookup through sorgu_sayi. Single quotes
                                                                                    ' are doubled before the value is placed in the
                                                                                    ' query text.
                                                                                    sarticlekodu = sorgu_sayi(KeyCode.sorgula_Decimal("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT     tbMusteri.lKodu FROM         tbMusteriKarti INNER JOIN                       tbMusteri ON tbMusteriKarti.nMusteriID = tbMusteri.nMusteriID WHERE     (tbMusteriKarti.nKartNo = '" & Replace(Trim(sarticlekodu), "'", "''") & "')"), 0)
                                                                                End If

                                                                                ' Character 40 sets the flag (blank or "K" give
                                                                                ' True, "A" gives False), and an "escort" register
                                                                                ' sets it to False.
                                                                                If Trim(line.Substring(39, 1)) = "" Then
                                                                                    nTopIslem = True
                                                                                Else
                                                                                    If Trim(line.Substring(39, 1)) = "A" Then
                                                                                        nTopIslem = False
                                                                                    Else
                                                                                        If Trim(line.Substring(39, 1)) = "K" Then
                                                                                            nTopIslem = True
                                                                                        End If
                                                                                    End If
                                                                                End If

                                                                                If kasa = "escort" Then
                                                                                    nTopIslem = False
                                                                                End If

                                                                                ' This last test decides the flag passed to both
                                                                                ' calls below, whatever character 40 or the register
                                                                                ' type set above.
                                                                                If sarticlekodu = "" Or sarticlekodu = "0" Then
                                                                                    nTopIslem = True
                                                                                Else
                                                                                    nTopIslem = False
                                                                                End If
                                                                                nToplamKontrol = nToplamKontrol + 1
                                                                                satirno = nToplamKontrol
                                                                                nOdemeTur = 11

                                                                                ' The header is updated with the customer code
                                                                                ' before the customer row is written.
                                                                                intersatiskayit_baslik_degistir(sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, dFisTarihi, sbaslik_kodu, nStatus, sKullanici, nToplamYapildi, nTopIslem)
                                                                                intersatiskayit(sFisNo, satirno, sfis_tipi, nislem_tur, dtarihi, sbelgeno, sarticlekodu, sMagaza, nOdemeTur, 0, "", dFisTarihi, sPromosyonNo, sbaslik_kodu, n_barkodu, 0, 0, 0, 0, "", 0, 0, 0, 0, "", nKur1, nTopIslemCiro, dsaati, nStatus, sKullanici, nToplamYapildi, nTopIslem)

                                                                                ' Clearing the customer code and both flags keeps
                                                                                ' them from applying to the next receipt.
                                                                                sarticlekodu = ""
                                                                                nTopIslem = True
                                                                                nToplamYapildi = False

                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Lines of any other length or type are skipped after this warning. The number
                ' shown is the running row counter, not the line's position in the file.
                XtraMessageBox.Show(KeyCode.Sorgu_sDil("Hatalı İndex Satırı: ", KeyCode.sDil) & nToplamKontrol, KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If




        End While

        ' Only the import reader is still open at this point. The counting reader was closed after
        ' the first pass.
        sr.Close()

        ' The wait dialog opened before the import pass is closed once every line has been
        ' processed.
        waitdlg.Close()
    End Sub

End Class
