' Imports a cash-register sales export into the database. Each line is a fixed-width 40-character
' record, with a two-digit type code in its ninth and tenth characters. A first pass counts item
' and return lines for the wait dialog and notes whether any type 38 line exists; if one does,
' item rows are written at the 38 line instead of at their own line. The second pass keeps receipt
' state in local variables (register, Z number, date, running total, customer number, row
' counter), so the lines must come in receipt order: header, date, items, discount, subtotal,
' payment, close. Rows are written through intersatiskayit, and the three *_degistir methods
' receive the same receipt keys together with a changed item, total or header value.
Imports System.IO
Imports System.Data.OleDb
Imports DevExpress.XtraEditors

Partial Public Class AppYazarKasa
    ''' <summary>
    ''' Reads the file at dosya and writes its records as rows. kasa = "escort" divides every amount
    ''' field by 100, and sMagaza is put in front of the register code to form the account code.
    ''' nStatus is the status for rows until a type 30 line sets it, and nIslem = 2 turns on the
    ''' full-discount handling of type 6 lines.
    ''' </summary>
    Public Sub intersatisoku(ByVal dosya As String, ByVal kasa As String, ByVal sMagaza As String, ByVal nStatus As Integer, ByVal sKullanici As String, ByVal nIslem As Integer)
        status = False
        Dim dosya1 As String = dosya
        Dim objReader As StreamReader
        ' Two readers are opened on the same file: betaReader for the counting pass and objReader
        ' for the import pass. Each is read to its end once.
        objReader = File.OpenText(dosya1)
        Dim betaReader As StreamReader
        betaReader = File.OpenText(dosya1)

        Dim dCariCode As String
        Dim dSecSayac As String
        Dim dStokID As String
        Dim dFisNo As String
        Dim dZKPrint As String
        Dim dKasaID As Integer
        Dim dDuzeltmeTipi As String
        Dim dIslemTipi As Integer
        Dim dTarih As String
        Dim dTarih2 As String
        Dim dZNo As String
        Dim dMusKartNo As String
        Dim dTur As Integer
        Dim nStokKodu As Integer
        Dim dAyrimTip As String

        Dim dKdvOran As Decimal
        Dim dTutari As Decimal
        Dim dKdvTutari As Decimal
        Dim dToplam_Decimal As Decimal
        Dim dMiktar_ As Decimal
        Dim dTutari_ As Decimal
        Dim sKdvYuvarlama As String
        Dim dIndirimOran As Decimal
        Dim dIndirimTutar As Decimal
        Dim dToplam_Ara_Decimal As Decimal
        Dim dStokBirimi As String
        Dim dBarkodCode_ As String
        Dim dIndirimTutar_ As Decimal

        Dim dVarsMusteri As Boolean
        Dim varstoplam As Boolean
        Dim varsatirsinir As Boolean

        Dim nToplam_Adet As Integer
        Dim nSayac_Adet As Integer

        dCariCode = ""
        dSecSayac = ""
        dStokID = ""
        ' dFisNo is a String, so the integer 0 is stored as "0". Type 11 treats that value, like
        ' an empty string, as "no customer number".
        dFisNo = 0
        dZKPrint = ""
        dKasaID = 0
        dDuzeltmeTipi = "P"
        dIslemTipi = 0
        ' Placeholder date and time, used by item rows when no type 3 line has come before them.
        dTarih = "01/01/1900"
        dTarih2 = "01/01/1900"
        dZNo = ""
        dMusKartNo = ""
        dTur = 3
        nStokKodu = 0
        dAyrimTip = ""
        dKdvOran = 0
        dTutari = 0
        dKdvTutari = 0
        dToplam_Decimal = 0
        dMiktar_ = 0
        dTutari_ = 0
        sKdvYuvarlama = "TOP"
        dIndirimOran = 0
        dIndirimTutar = 0
        dToplam_Ara_Decimal = 0
        dStokBirimi = "01"
        dBarkodCode_ = "NAK"
        dIndirimTutar_ = 0

        dVarsMusteri = True
        varstoplam = False
        varsatirsinir = False
        nToplam_Adet = 0
        nSayac_Adet = 0
        ' Counting pass. It only reads the type code, so records of a wrong length are counted
        ' here too.
        Do While betaReader.Peek > -1
            Dim bData As String
            bData = betaReader.ReadLine()

            Dim Data_ As Object
            ' Mid is 1-based, so Mid(bData, 9, 2) takes the same two characters as Substring(8, 2)
            ' in the second pass.
            Data_ = Trim(Mid(bData, 9, 2))

            nToplam_Adet = nToplam_Adet + 1


            Try
                ' Comparing this Object string with an integer converts it to a number. A
                ' non-numeric code throws, and the message that is shown names nToplam_Adet, the
                ' number of lines read so far including this one.
                If Data_ = 4 Then
                    ' Only item lines (4) and return lines (5) add to the count shown in the
                    ' dialog. Type 25 return lines are not counted.
                    nSayac_Adet = nSayac_Adet + 1
                ElseIf Data_ = 5 Then
                    nSayac_Adet = nSayac_Adet + 1
                ElseIf Data_ = 38 Then
                    ' If a type 38 line appears anywhere in the file, types 4, 5 and 25 skip their
                    ' own write, and each 38 line writes one row from the most recent item values.
                    varstoplam = True
                End If
            Catch ex As Exception
                XtraMessageBox.Show(dosya.ToString + Sorgu_sDil("İsimli Dosyada ", sDil) + CStr(nToplam_Adet) + Sorgu_sDil(" Kayıtlı Satır Hatalı,Lütfen Kontrol Ediniz", sDil), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Question)
            End Try

        Loop
        betaReader.Close()

        ' The dialog shows the counted total, then the counter is reset so the second pass can
        ' reuse it to number rows.
        Dim Dialog As New brkdutil.WaitDlgFrm("Toplam Satır :" & nSayac_Adet)
        nSayac_Adet = 0

        Dim Command As New OleDbCommand
        Dim oConnection As New OleDbConnection
        oConnection.ConnectionString = connection
        Command.CommandTimeout = 0
        Command.Connection = oConnection

        ' The counter goes up once for every line read and once more for every row numbered. So a
        ' plain item line moves dSecSayac forward by two, not by one.
        Do While objReader.Peek > -1
            nSayac_Adet = nSayac_Adet + 1
            Dim aData As String
            aData = objReader.ReadLine()

            Dim Data As Object
            Data = Trim(Mid(aData, 9, 2))

            ' Every field below is read by a fixed offset, and Substring(30, 10) and Substring(39,
            ' 1) end exactly at character 40. Any other length, or a type code that is not a
            ' number, is reported and the line is skipped.
            If aData.Length = 40 And IsNumeric(Data) Then

                ' Types 1 and 2 open a sale, with correction type "P" and "K". Types 24 and 21
                ' open the same two kinds with dIslemTipi = 1. Each one clears the running total
                ' and the full-discount flag.
                If Data = 1 Then

                    dToplam_Decimal = 0
                    varsatirsinir = False
                    ' The account code uses the four characters at offset 28. The register id
                    ' reads six characters from that same offset, so both depend on one field.
                    dCariCode = sMagaza + Trim(aData.Substring(28, 4))
                    dZKPrint = Trim(aData.Substring(15, 3))
                    dKasaID = CInt(Trim(aData.Substring(28, 6)))
                    dDuzeltmeTipi = "P"
                    dIslemTipi = 0
                    dZNo = Trim(aData.Substring(23, 4))
                    dMusKartNo = ""
                ElseIf Data = 2 Then

                    dToplam_Decimal = 0
                    varsatirsinir = False
                    dCariCode = sMagaza + Trim(aData.Substring(28, 4))
                    dZKPrint = Trim(aData.Substring(15, 3))
                    dKasaID = CInt(Trim(aData.Substring(28, 6)))
                    dDuzeltmeTipi = "K"
                    dIslemTipi = 0
                    dZNo = Trim(aData.Substring(23, 4))
                    dMusKartNo = ""

                ElseIf Data = 24 Then

                    dToplam_Decimal = 0
                    varsatirsinir = False
                    ' dIslemTipi = 1 makes the later subtotal, payment and full-discount steps
                    ' negate their amounts for this receipt.
                    dIslemTipi = 1
                    dCariCode = sMagaza + Trim(aData.Substring(28, 4))
                    dZKPrint = Trim(aData.Substring(15, 3))
                    dKasaID = CInt(Trim(aData.Substring(28, 6)))
                    dDuzeltmeTipi = "P"
                    dIslemTipi = 1
                    dZNo = Trim(aData.Substring(23, 4))
                    dMusKartNo = ""

                ElseIf Data = 21 Then

                    dToplam_Decimal = 0
                    varsatirsinir = False
                    dIslemTipi = 1
                    dCariCode = sMagaza + Trim(aData.Substring(28, 4))
                    dZKPrint = Trim(aData.Substring(15, 3))
                    dKasaID = CInt(Trim(aData.Substring(28, 6)))
                    dDuzeltmeTipi = "K"
                    dIslemTipi = 1
                    dZNo = Trim(aData.Substring(23, 4))
                    dMusKartNo = ""

                ElseIf Data = 22 Then

                    ' The customer card number from a type 22 line stays set until the next
                    ' opening line clears it.
                    dMusKartNo = Trim(aData.Substring(15, 4))

                ElseIf Data = 3 Then

                    ' The date is ten characters from offset 15. dTarih2 adds the eight characters
                    ' at offset 28 (time), separated by a space.
                    dTarih = Trim(aData.Substring(15, 10))
                    dTarih2 = dTarih + " " + Trim(aData.Substring(28, 8))

                ElseIf Data = 4 Then

                    ' Item line: stock code at offset 21, rate at offset 15, amount in the last
                    ' ten characters.
                    nStokKodu = CInt(Trim(aData.Substring(21, 6)))
                    dKdvOran = CDec(Trim(aData.Substring(15, 6)))

                    ' A zero rate becomes 0.01 so the division below cannot divide by zero. For
                    ' example, amount 500 with rate 0 gives dTutari = 500 / 0.01 = 50000.
                    If dKdvOran = 0 Then dKdvOran = CDec(1 / 100)

                    dKdvTutari = CDec(Trim(aData.Substring(30, 10)))
                    ' dTutari is the amount divided by the rate. For example, rate 8 and amount
                    ' 1080 give 135, and for "escort" they become 10.80 and 1.35.
                    dTutari = CDec(dKdvTutari / dKdvOran)

                    If kasa = "escort" Then
                        dKdvTutari = dKdvTutari / 100  'ESCORT YAZARKASASINDAN (KDV ) GELEN DEGERDE FAZLA 00
                        dTutari = dTutari / 100
                    End If

                    dStokBirimi = Trim(aData.Substring(28, 2))
                    dTur = 3

                    ' A row is written here only when the file has no type 38 line. Either way,
                    ' the values stay in the locals for types 38 and 6.
                    If varstoplam = False Then
                        nSayac_Adet = nSayac_Adet + 1
                        dSecSayac = CStr(nSayac_Adet)
                        dStokID = dSecSayac
                        dAyrimTip = ""
                        ' The quotient goes out as dMiktar_ and the amount as dTutari_. A later
                        ' SNS discount divides by dTutari_ to get its percentage.
                        dMiktar_ = dTutari
                        dTutari_ = dKdvTutari


                        intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, dTur, nStokKodu, dAyrimTip, dZNo, dMusKartNo, dZKPrint, _
                        "", 0, dKdvOran, dMiktar_, dTutari_, "", 0, _
                        0, dTutari, dKdvTutari, dStokBirimi, 0, 0, dTarih2, _
                        nStatus, sKullanici, varsatirsinir, 1)
                    End If
                    ' The running total counts every item, written now or not. Types 6, 8 and 10
                    ' compare with it or copy it, and types 9 and 10 reset it.
                    dToplam_Decimal = dToplam_Decimal + dKdvTutari


                ElseIf Data = 5 Then  ''''İADEYİ DÜSÜREN BLOK

                    nStokKodu = CInt(Trim(aData.Substring(21, 6)))
                    dKdvOran = CDec(Trim(aData.Substring(15, 6)))

                    If dKdvOran = 0 Then dKdvOran = CDec(1 / 100)

                    dKdvTutari = CDec(Trim(aData.Substring(30, 10)))
                    dTutari = CDec(dKdvTutari / dKdvOran)

                    If kasa = "escort" Then
                        dKdvTutari = dKdvTutari / 100  'ESCORT YAZARKASASINDAN (KDV ) GELEN DEGERDE FAZLA 00
                        dTutari = dTutari / 100
                    End If

                    'eksiliyor
                    dKdvOran = -dKdvOran
                    dTutari = -dTutari
                    dKdvTutari = -dKdvTutari

                    dStokBirimi = Trim(aData.Substring(28, 2))
                    ' Return lines have the same layout as item lines. After negation, the rate,
                    ' quotient and amount are all negative, so the running total goes down. For
                    ' example, a 1080 return at rate 8 adds −1080.
                    dTur = 4


                    If varstoplam = False Then
                        nSayac_Adet = nSayac_Adet + 1
                        dSecSayac = CStr(nSayac_Adet)
                        dStokID = dSecSayac
                        dAyrimTip = ""
                        dMiktar_ = dTutari
                        dTutari_ = dKdvTutari


                        intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, dTur, nStokKodu, dAyrimTip, dZNo, dMusKartNo, dZKPrint, _
                        "", 0, dKdvOran, dMiktar_, dTutari_, "", 0, _
                        0, dTutari, dKdvTutari, dStokBirimi, 0, 0, dTarih2, _
                        nStatus, sKullanici, varsatirsinir, 1)
                    End If
                    dToplam_Decimal = dToplam_Decimal + dKdvTutari

                ElseIf Data = 25 Then  ''''IADEYI DÜSÜREN BLOK

                    ' Type 25 is handled exactly like type 5.
                    nStokKodu = CInt(Trim(aData.Substring(21, 6)))
                    dKdvOran = CDec(Trim(aData.Substring(15, 6)))

                    If dKdvOran = 0 Then dKdvOran = CDec(1 / 100)

                    dKdvTutari = CDec(Trim(aData.Substring(30, 10)))
                    dTutari = CDec(dKdvTutari / dKdvOran)

                    If kasa = "escort" Then
                        dKdvTutari = dKdvTutari / 100  'ESCORT YAZARKASASINDAN (KDV ) GELEN DEGERDE FAZLA 00
                        dTutari = dTutari / 100
                    End If

                    'eksiliyor
                    dKdvOran = -dKdvOran
                    dTutari = -dTutari
                    dKdvTutari = -dKdvTutari

                    dStokBirimi = Trim(aData.Substring(28, 2))
                    dTur = 4


                    If varstoplam = False Then
                        nSayac_Adet = nSayac_Adet + 1
                        dSecSayac = CStr(nSayac_Adet)
                        dStokID = dSecSayac
                        dAyrimTip = ""
                        dMiktar_ = dTutari
                        dTutari_ = dKdvTutari


                        intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, dTur, nStokKodu, dAyrimTip, dZNo, dMusKartNo, dZKPrint, _
                        "", 0, dKdvOran, dMiktar_, dTutari_, "", 0, _
                        0, dTutari, dKdvTutari, dStokBirimi, 0, 0, dTarih2, _
                        nStatus, sKullanici, varsatirsinir, 1)
                    End If
                    dToplam_Decimal = dToplam_Decimal + dKdvTutari

                ElseIf Data = 38 Then

                    ' The two twelve-character fields at offsets 15 and 28 are joined into
                    ' dAyrimTip, which only this row sends with a non-empty value.
                    dAyrimTip = Trim(aData.Substring(15, 12))
                    dAyrimTip = dAyrimTip + Trim(aData.Substring(28, 12))



                    ' Every type 38 line also had varstoplam set in the counting pass, so the
                    ' check below passes for it. The row reuses the quotient, amount, rate and
                    ' unit of the last item or return line.
                    nSayac_Adet = nSayac_Adet + 1
                    dSecSayac = CStr(nSayac_Adet)
                    dStokID = dSecSayac
                    dMiktar_ = dTutari
                    dTutari_ = dKdvTutari


                    If varstoplam = True Then
                        intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, dTur, nStokKodu, dAyrimTip, dZNo, dMusKartNo, dZKPrint, _
                        "", 0, dKdvOran, dMiktar_, dTutari_, "", 0, _
                        0, dTutari, dKdvTutari, dStokBirimi, 0, 0, dTarih2, _
                        nStatus, sKullanici, varsatirsinir, 1)
                    End If

                ElseIf Data = 6 Then

                    ' Discount line: a three-character rounding mode at offset 15, a two-character
                    ' percentage at offset 25 ("--" means none), and the amount in the last ten
                    ' characters.
                    sKdvYuvarlama = Trim(aData.Substring(15, 3))

                    If Trim(aData.Substring(25, 2)) = "--" Then
                        dIndirimOran = 0
                    Else
                        ' A string assigned to a Decimal is converted implicitly, so a non-numeric
                        ' percentage throws here.
                        dIndirimOran = Trim(aData.Substring(25, 2))
                    End If

                    nSayac_Adet = nSayac_Adet + 1
                    dSecSayac = CStr(nSayac_Adet)
                    dIndirimTutar = CDec(Trim(aData.Substring(30, 10)))

                    If kasa = "escort" Then
                        dIndirimTutar = dIndirimTutar / 100
                    End If

                    dTur = 6

                    ' With nIslem = 2, a discount equal to the whole running total sets
                    ' varsatirsinir. Then no discount row is written, the total is sent through
                    ' intersatiskayit_toplam_degistir, and the later type 8 and type 10 lines take
                    ' the running total instead of their own fields.
                    If dIndirimTutar = dToplam_Decimal And nIslem = 2 Then
                        varsatirsinir = True
                        dToplam_Ara_Decimal = dToplam_Decimal

                        nSayac_Adet = nSayac_Adet + 1
                        dSecSayac = CStr(nSayac_Adet)
                        dBarkodCode_ = "TOP"
                        dIndirimTutar_ = 0
                        dTur = 8
                        ' For types 24 and 21 the total goes out negative, for example 250 becomes
                        ' −250.
                        If dIslemTipi = 1 Then
                            dToplam_Ara_Decimal = -dToplam_Ara_Decimal
                        End If
                        intersatiskayit_toplam_degistir(dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dZNo, dZKPrint, dToplam_Ara_Decimal, sKullanici, varsatirsinir)
                    Else
                        varsatirsinir = False
                        ' In SNS mode the discount is applied to the last item row (dStokID), not
                        ' written as a row of its own.
                        If sKdvYuvarlama = "SNS" Then
                            Dim stoptopla_Decimal As Decimal
                            Dim stoptopla_indirim As Decimal
                            stoptopla_Decimal = dTutari
                            stoptopla_indirim = dKdvTutari

                            dKdvTutari = dKdvTutari - dIndirimTutar

                            ' The rate is the one from the last item. For example, amount 100 at
                            ' rate 8 with a discount of 10 gives 90 / 8 = 11.25, and the
                            ' percentage is 10 / 100 × 100 = 10.
                            dTutari = CDec(dKdvTutari / dKdvOran)
                            dIndirimOran = CDec(dIndirimTutar / dTutari_) * 100

                            intersatiskayit_degistir(dCariCode, dStokID, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, _
                            dTur, 0, "", dZNo, dZKPrint, "", 0, _
                            0, 0, 0, sKdvYuvarlama, dIndirimOran, dIndirimTutar, dTutari, dKdvTutari, _
                            "", 0, 0, dTarih2, _
                            nStatus, sKullanici, varsatirsinir, 1)

                            ' The item values are restored so a later type 38 row still carries
                            ' the undiscounted figures. The discount state is then cleared.
                            dTutari = stoptopla_Decimal
                            dKdvTutari = stoptopla_indirim

                            dIndirimOran = 0
                            dIndirimTutar = 0
                            sKdvYuvarlama = ""
                        Else
                            ' Otherwise a separate type 6 row carries the mode, percentage and
                            ' discount amount.
                            intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, _
                            dTur, 0, "", dZNo, dMusKartNo, dZKPrint, "", 0, _
                            0, 0, 0, sKdvYuvarlama, dIndirimOran, dIndirimTutar, _
                            0, 0, "", 0, 0, dTarih2, _
                            nStatus, sKullanici, varsatirsinir, 1)
                        End If
                    End If

                ElseIf Data = 8 Then
                    ' After a full discount the subtotal is the running total and nothing is
                    ' written. Otherwise the printed subtotal is read, scaled and sent as the
                    ' receipt total.
                    If varsatirsinir = True Then
                        dToplam_Ara_Decimal = dToplam_Decimal

                    Else
                        dToplam_Ara_Decimal = CDec(Trim(aData.Substring(30, 10)))

                        If kasa = "escort" Then
                            dToplam_Ara_Decimal = dToplam_Ara_Decimal / 100   'ESCORT YAZARKASASINDAN (KDV ) GELEN DEGERDE FAZLA 00
                        End If

                        nSayac_Adet = nSayac_Adet + 1
                        dSecSayac = CStr(nSayac_Adet)
                        dBarkodCode_ = "TOP"
                        dIndirimTutar_ = 0
                        dTur = 8
                        intersatiskayit_toplam_degistir(dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dZNo, dZKPrint, dToplam_Ara_Decimal, sKullanici, varsatirsinir)
                    End If
                ElseIf Data = 9 Then
                    ' Column 12 holds a single-character payment code, and the amount and the
                    ' receipt total are negative for returns.
                    dBarkodCode_ = Trim(aData.Substring(11, 1))
                    ' For "escort" the sign is applied before the scaling, which gives the same
                    ' result. For example, 1500 becomes −15.00 on a return.
                    dIndirimTutar_ = CDec(Trim(aData.Substring(30, 10)))

                    ' Math.Abs before negation keeps the subtotal negative even if the type 6 step
                    ' already negated it.
                    If dIslemTipi = 1 Then
                        dIndirimTutar_ = -dIndirimTutar_
                        dToplam_Ara_Decimal = -Math.Abs(dToplam_Ara_Decimal)
                    End If

                    If kasa = "escort" Then
                        dIndirimTutar_ = dIndirimTutar_ / 100   'ESCORT YAZARKASASINDAN (KDV ) GELEN DEGERDE FAZLA 00
                    End If

                    nSayac_Adet = nSayac_Adet + 1
                    dSecSayac = CStr(nSayac_Adet)

                    dTur = 9

                    ' The payment row carries both the payment amount and the current subtotal.
                    ' Then the running total is reset for the next receipt.
                    intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, _
                    dTur, 0, "", dZNo, dMusKartNo, dZKPrint, dBarkodCode_, dIndirimTutar_, _
                    0, 0, 0, "", 0, _
                    0, 0, 0, "", 0, _
                    dToplam_Ara_Decimal, dTarih2, _
                    nStatus, sKullanici, varsatirsinir, 1)

                    dToplam_Decimal = 0
                ElseIf Data = 10 Then
                    ' The payment code for type 10 is the two characters at offset 25, not the
                    ' single character used by type 9.
                    dBarkodCode_ = Trim(aData.Substring(25, 2))
                    If varsatirsinir = True Then
                        ' After a full discount the running total replaces the amount field, and
                        ' the "escort" scaling is not applied because that total is already
                        ' scaled.
                        dIndirimTutar_ = dToplam_Decimal
                    Else
                        dIndirimTutar_ = CDec(Trim(aData.Substring(30, 10)))
                        If kasa = "escort" Then
                            dIndirimTutar_ = dIndirimTutar_ / 100
                        End If
                    End If
                    If dIslemTipi = 1 Then
                        dIndirimTutar_ = -dIndirimTutar_
                        dToplam_Ara_Decimal = -Math.Abs(dToplam_Ara_Decimal)
                    End If

                    nSayac_Adet = nSayac_Adet + 1
                    dSecSayac = CStr(nSayac_Adet)

                    dTur = 10
                    intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, _
                    dTur, 0, "", dZNo, dMusKartNo, dZKPrint, dBarkodCode_, dIndirimTutar_, _
                    0, 0, 0, "", 0, _
                    0, 0, 0, "", 0, _
                    dToplam_Ara_Decimal, dTarih2, _
                    nStatus, sKullanici, varsatirsinir, 1)

                    dToplam_Decimal = 0

                ElseIf Data = 30 Then

                    ' The character at offset 26 sets the status: blank gives 1, "0" or "1" gives
                    ' 2, "2" gives 3. Any other character leaves nStatus unchanged.
                    If Trim(aData.Substring(26, 1)) = "" Then
                        nStatus = 1
                    ElseIf Trim(aData.Substring(26, 1)) = "0" Then
                        nStatus = 2
                    ElseIf Trim(aData.Substring(26, 1)) = "1" Then
                        nStatus = 2
                    ElseIf Trim(aData.Substring(26, 1)) = "2" Then
                        nStatus = 3
                    End If

                    dToplam_Ara_Decimal = CDec(Trim(aData.Substring(30, 10)))
                    If kasa = "escort" Then
                        dToplam_Ara_Decimal = dToplam_Ara_Decimal / 100   'ESCORT YAZARKASASINDAN (KDV ) GELEN DEGERDE FAZLA 00
                    End If

                    nSayac_Adet = nSayac_Adet + 1
                    dSecSayac = CStr(nSayac_Adet)
                    dTur = 30

                    ' The header is updated first, then the total, and the closing row is written
                    ' last, all with the scaled total from this line.
                    intersatiskayit_baslik_degistir(dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, dZNo, dZKPrint, nStatus, sKullanici, varsatirsinir, dVarsMusteri)
                    intersatiskayit_toplam_degistir(dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dZNo, dZKPrint, dToplam_Ara_Decimal, sKullanici, varsatirsinir)

                    intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, _
                    dTur, 0, "", dZNo, dMusKartNo, dZKPrint, "", 0, _
                    0, 0, 0, "", 0, _
                    0, 0, 0, "", 0, _
                    dToplam_Ara_Decimal, dTarih2, _
                    nStatus, sKullanici, varsatirsinir, 1)
                    ' nStatus is passed ByVal, so resetting it to 1 only affects the later
                    ' receipts in this file.
                    dFisNo = ""
                    dVarsMusteri = True
                    nStatus = 1
                ElseIf Data = 11 Then
                    ' The customer number joins the twelve characters at offset 15 and the eight
                    ' at offset 28. Values longer than five characters are treated as card numbers
                    ' and replaced by a looked-up customer code.
                    dFisNo = Trim(aData.Substring(15, 12))
                    dFisNo = dFisNo + Trim(aData.Substring(28, 8))

                    If Len(dFisNo.ToString) > 5 Then
                        Dim musSorgu As String
                        Dim musPrimerSayac As String

                        ' The card number goes into the query text with each single quote doubled.
                        ' The read uses READ UNCOMMITTED isolation.
                        musSorgu = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT     tbMusteri.lKodu FROM         tbMusteriKarti INNER JOIN                       tbMusteri ON tbMusteriKarti.nMusteriID = tbMusteri.nMusteriID WHERE     (tbMusteriKarti.nKartNo = '" & Replace(Trim(dFisNo), "'", "''") & "')"

                        ' Whatever sorgu_sayi returns for the lookup result becomes the customer
                        ' number, so an unknown card can leave "0".
                        musPrimerSayac = sorgu_sayi(sorgula_Decimal(musSorgu), 0)

                        dFisNo = musPrimerSayac

                    End If

                    If Trim(aData.Substring(39, 1)) = "" Then
                        dVarsMusteri = True
                    ElseIf Trim(aData.Substring(39, 1)) = "A" Then
                        dVarsMusteri = False
                    ElseIf Trim(aData.Substring(39, 1)) = "K" Then
                        dVarsMusteri = True
                    End If

                    If kasa = "escort" Then
                        dVarsMusteri = False
                    End If

                    ' This test sets the flag that is passed on below: an empty or "0" customer
                    ' number gives True, and any other gives False.
                    If dFisNo = "" Or dFisNo = "0" Then
                        dVarsMusteri = True
                    Else
                        dVarsMusteri = False
                    End If
                    nSayac_Adet = nSayac_Adet + 1
                    dSecSayac = CStr(nSayac_Adet)
                    dTur = 11
                    intersatiskayit_baslik_degistir(dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, dZNo, dZKPrint, nStatus, sKullanici, varsatirsinir, dVarsMusteri)


                    ' This row passes dVarsMusteri as its last argument, where the other row
                    ' writes pass 1.
                    intersatiskayit(dCariCode, dSecSayac, dDuzeltmeTipi, dIslemTipi, dTarih, dKasaID, dFisNo, sMagaza, _
                    dTur, 0, "", dZNo, dMusKartNo, dZKPrint, "", 0, _
                    0, 0, 0, "", 0, _
                    0, 0, 0, "", 0, _
                    dToplam_Ara_Decimal, dTarih2, _
                    nStatus, sKullanici, varsatirsinir, dVarsMusteri)

                    ' The customer state and the full-discount flag are cleared so they do not
                    ' carry into the next receipt.
                    dFisNo = ""
                    dVarsMusteri = True
                    varsatirsinir = False

                End If

            Else
                ' The line is skipped after the warning. The number shown is the row counter,
                ' which can run ahead of the physical line number.
                XtraMessageBox.Show(Sorgu_sDil("Hatalı İndex Satırı: ", sDil) + CStr(nSayac_Adet), Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If

        Loop

        ' The import reader is closed only after every line is processed, and then the wait dialog
        ' is removed.
        objReader.Close()
        Dialog.Close()

    End Sub
End Class
