' Regenerates the flat text files that a POS terminal reads from a posgenel folder. One method
' writes the changed stock items and the other writes the customer accounts. Each method builds
' the folder path, deletes and recreates its output files, and clears the BTBLINTERPOSIDX table.
' It then walks a DataSet and writes one fixed-layout line per accepted row, with progress shown
' on the Progress bar. The stock method reads the class's dataset1; the customer method gets its
' rows from intercariler, fills BTBLINTERPOSIDX as it writes, and then writes two index files from
' interbarkodidx and interpluidx. Both use the class field sayi as a running counter and reset it
' at the start.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class AppYazarKasa

    ''' <summary>
    ''' Writes TEKURUN.DAT with one line per distinct PLU number taken from dataset1. BARKOD.IDX and
    ''' PLUNO.IDX are recreated but get no lines here, so they are left as empty files.
    ''' </summary>
    Private Sub dosyaolusturINTER_degisen(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer, ByVal sGramaj As String)
        Dim sBarkodDosyaTekursutu1, sBarkodDosyaTekursutu2, sBarkodDosyaTekursutu6, sBarkodDosyaBarkod, sBarkodDosyaStokAdi As String
        Dim cBirimCinsi, sPluno, sBarkodSayisi As Object
        Dim ssatirbarok As String
        Dim ofSource As New ComboBox
        Dim sBarkodreaderpluno As String = ""
        Dim combobaglantisi As OleDbConnection
        Dim comCommand As OleDbCommand
        Dim sBarkodReader As StreamWriter
        Dim row As DataRow
        Dim barkodsayi As Integer
        Dim sozelcumle As String
        Dim objValue As Object

        Dim sAracI As String = ":"

        ' A remote desktop client share already names a drive folder, so no colon goes between
        ' sPath and sFile. Otherwise sPath is a drive letter: "C" and "\POS" give
        ' "C:\POS\posgenel\TEKURUN.DAT".
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            sAracI = ""
        End If
        sBarkodDosyaTekursutu1 = "" & sPath & sAracI & sFile & "\posgenel\TEKURUN.DAT"
        sBarkodDosyaTekursutu2 = "" & sPath & sAracI & sFile & "\posgenel\BARKOD.IDX"
        sBarkodDosyaTekursutu6 = "" & sPath & sAracI & sFile & "\posgenel\PLUNO.IDX"

        ' Deleting first means the AppendText calls below start each file empty instead of adding
        ' to the lines of an earlier run.
        Dim bardosya As New FileInfo(sBarkodDosyaTekursutu1)
        If bardosya.Exists Then
            bardosya.Delete()
        End If
        Dim bardosya2 As New FileInfo(sBarkodDosyaTekursutu2)
        If bardosya2.Exists Then
            bardosya2.Delete()
        End If
        Dim bardosya6 As New FileInfo(sBarkodDosyaTekursutu6)
        If bardosya6.Exists Then
            bardosya6.Delete()
        End If
        sBarkodReader = File.AppendText(sBarkodDosyaTekursutu1)
        Dim fsr5 As StreamWriter
        fsr5 = File.AppendText(sBarkodDosyaTekursutu2)
        Dim fsr6 As StreamWriter
        fsr6 = File.AppendText(sBarkodDosyaTekursutu6)
        sayi = 0

        combobaglantisi = New OleDbConnection
        combobaglantisi.ConnectionString = connection
        comCommand = New OleDbCommand
        comCommand.CommandTimeout = 0
        comCommand.Connection = combobaglantisi
        combobaglantisi.Open()
        ' Clears the rows with IND above zero before the export. The isolation level is set in the
        ' same command batch as the delete.
        comCommand.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED DELETE FROM BTBLINTERPOSIDX WHERE IND > 0"
        comCommand.ExecuteNonQuery()
        combobaglantisi.Close()

        combobaglantisi.Open()

        ' The progress maximum is the row count of dataset1's first table, so dataset1 must be
        ' filled before this method is called.
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "İnter Pos Değişen Stoklar Dosyası Oluşturuluyor...")

        Dim i As Integer = 0
        For Each row In dataset1.Tables(0).Rows
            ' Only rows with a price strictly between 0 and one billion and a numeric barcode are
            ' exported; the rest are skipped without notice.
            If row.Item("FIYAT1") > 0 And row.Item("FIYAT1") < 1000000000 Then 'NOT/ Fiyat 1 Milyardan Büyük Olmadığı Zaman Dönsün Döngü
                If IsNumeric(row.Item("sBarkod")) Then

                    sBarkodDosyaBarkod = Trim(row.Item("sBarkod"))
                    If IsDBNull(row.Item("sBarkod")) Then
                        barkodsayi = 0
                    Else
                        barkodsayi = sBarkodDosyaBarkod.Length
                    End If
                    ' For unit "P", FIYAT1 is zeroed in the DataRow itself, so dataset1 keeps the
                    ' change. The exported price is then 0 unless a nonzero lFiyat is chosen
                    ' below.
                    If row.Item("sBirimCinsi1") = "P" Then row.Item("FIYAT1") = 0
                    ' Price type 1 always uses FIYAT1. Any other type uses lFiyat, falling back to
                    ' FIYAT1 when lFiyat is 0.
                    If Not sFiyattipi = 1 Then
                        If row.Item("lFiyat") = 0 Then
                            objValue = row.Item("FIYAT1")
                        Else
                            objValue = row.Item("lFiyat")
                        End If
                    Else
                        objValue = row.Item("FIYAT1")
                    End If

                    ' Barcodes shorter than five characters produce no line at all.
                    If barkodsayi >= 5 Then

                        ' Lengths 13, 8 and 6 pass unchanged with flag "H". A 14-character
                        ' barcode, and other lengths not listed, reach the final Else and are also
                        ' kept whole.
                        If Len(sBarkodDosyaBarkod) = 13 Then
                            ssatirbarok = sBarkodDosyaBarkod
                            ssatirbarok = degeruzunlukkontrol(ssatirbarok, 20)
                            sBarkodSayisi = "H"
                        ElseIf Len(sBarkodDosyaBarkod) = 8 Then
                            ssatirbarok = sBarkodDosyaBarkod
                            ssatirbarok = degeruzunlukkontrol(ssatirbarok, 20)
                            sBarkodSayisi = "H"
                        ElseIf Len(Trim(sBarkodDosyaBarkod)) = 5 Then
                            ' A five-digit code is treated as a scale item: sGramaj "27" and
                            ' barcode "12345" give "2712345", flagged "E".
                            ssatirbarok = sGramaj
                            ssatirbarok = ssatirbarok + sBarkodDosyaBarkod
                            ssatirbarok = degeruzunlukkontrol(ssatirbarok, 20)
                            sBarkodSayisi = "E"
                        ElseIf Len(sBarkodDosyaBarkod) > 14 Then
                            ssatirbarok = sBarkodDosyaBarkod
                            ssatirbarok = Microsoft.VisualBasic.Left(ssatirbarok, 13)
                            ssatirbarok = degeruzunlukkontrol(ssatirbarok, 20)

                            sBarkodSayisi = "H"

                        ElseIf Len(sBarkodDosyaBarkod) = 6 Then
                            ssatirbarok = sBarkodDosyaBarkod
                            ssatirbarok = degeruzunlukkontrol(ssatirbarok, 20)
                            sBarkodSayisi = "H"
                        Else
                            ssatirbarok = sBarkodDosyaBarkod
                            ssatirbarok = degeruzunlukkontrol(ssatirbarok, 20)
                            sBarkodSayisi = "H"

                        End If

                        sBarkodDosyaStokAdi = " " & UCase(Trim(row("sAciklama").ToString))
                        cBirimCinsi = UCase(row("sBirimCinsi1"))
                        ' An empty unit becomes "ADET". A unit of "P" overrides the barcode flag
                        ' with "P".
                        If cBirimCinsi = "" Then cBirimCinsi = "ADET"
                        cBirimCinsi = degeruzunlukkontrol(cBirimCinsi, 4)
                        If cBirimCinsi = "P" Then sBarkodSayisi = "P"

                        sozelcumle = ""
                        ' The VAT field comes from the first two characters of sKdvTipi with dots
                        ' removed: "8.00" gives "8." and then "8", and "18.00" gives "18". The
                        ' result is passed to sayiuzunlukkontrol with width 2 and "0".
                        sozelcumle = sozelcumle & sayiuzunlukkontrol(Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Left(row("sKdvTipi"), 2), ".", ""), 2, "0")

                        ' The PLU is the last six characters of nStokID, so 1234567 gives
                        ' "234567". IDs that share their last six digits collide, and only the
                        ' first one reaches the file.
                        sPluno = UCase(Microsoft.VisualBasic.Right(CStr(row.Item("nStokID")), 6))
                        sPluno = sayiuzunlukkontrol(sPluno, 6, "0")

                        ' FormatNumber gives two decimals with digit grouping off, and then commas
                        ' are removed. Under a culture with a comma decimal separator, 12.5
                        ' becomes "12,50" and then "1250", which is the price in hundredths.
                        objValue = sayiuzunlukkontrol(FormatNumber(objValue, 2, , , TriState.False).Replace(",", ""), 9, "0")


                        ssatirbarok = degeruzunlukkontrol(Trim(ssatirbarok), 20)

                        sBarkodDosyaStokAdi = degeruzunlukkontrol(Trim(sBarkodDosyaStokAdi), 20)

                        ' The ComboBox is never shown; its Items list only records which PLU
                        ' numbers are already written, so duplicates are skipped.
                        If ofSource.Items.Contains(sPluno) = False Then
                            sayi = sayi + 1
                            sBarkodreaderpluno = sayiuzunlukkontrol(sayi, 6, "0").ToString

                            If Trim(row("sBirimCinsi1").ToString) = "P" Then sBarkodSayisi = "P"
                            ' The line layout is "1", PLU, barcode, name, price, VAT, unit, flag,
                            ' in that order; each part comes from the width calls above.
                            sBarkodReader.WriteLine(1 & sPluno & ssatirbarok & sBarkodDosyaStokAdi & objValue & sozelcumle & cBirimCinsi & sBarkodSayisi)
                            ofSource.Items.Add(sPluno)
                        End If

                    End If

                End If

            End If
            i = i + 1
        Next
        ' Closing the writers flushes the lines to disk, and the helper ComboBox is then emptied
        ' and disposed.
        combobaglantisi.Close()
        sBarkodReader.Close()
        fsr5.Close()
        fsr6.Close()

        ofSource.Items.Clear()
        ofSource.Dispose()
        ofSource = Nothing
        Progress.HideProgress()

    End Sub

    ''' <summary>
    ''' Writes CARI.DAT with customer records and fills BTBLINTERPOSIDX with each written customer's
    ''' code, firm ID and line number. It then writes CARIKOD.IDX and CARINO.IDX from interbarkodidx
    ''' and interpluidx.
    ''' </summary>
    Private Sub dosyaolusturINTER_cariler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer, ByVal sKasa As String)
        Dim sAdres1, sIskonto, cFirmaKodu, sCariDosyaOzelAlan, sCariDosyaCariAdi, sCariDosyaCariKodu, sozelkod, sayac, sFirmaKodu, sVergiDairesi, sVergiNo, sVadeHesap As String
        Dim sbarkodidx As Object
        Dim comCommand As OleDbCommand
        Dim combobaglantisi As OleDbConnection
        Dim sCariReader As StreamWriter
        Dim sBarkodReaderidx, sBarkodReaderpluno As String
        Dim row As DataRow
        cFirmaKodu = ""
        sCariDosyaCariKodu = ""
        sCariDosyaCariAdi = ""
        sAdres1 = ""
        sVergiDairesi = ""
        sVergiNo = ""
        sIskonto = ""
        sVadeHesap = 1
        sozelkod = ""

        Dim sAracI As String = ":"

        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            sAracI = ""
        End If

        sCariDosyaOzelAlan = "" & sPath & sAracI & sFile & "\posgenel\CARI.DAT"
        sBarkodReaderidx = "" & sPath & sAracI & sFile & "\posgenel\CARINO.IDX"
        sBarkodReaderpluno = "" & sPath & sAracI & sFile & "\posgenel\CARIKOD.IDX"

        ' For the "Escort" register type, all three files go under posgenel\DATA instead of
        ' posgenel.
        If sKasa = "Escort" Then
            sCariDosyaOzelAlan = "" & sPath & sAracI & sFile & "\posgenel\DATA\CARI.DAT"
            sBarkodReaderidx = "" & sPath & sAracI & sFile & "\posgenel\DATA\CARINO.IDX"
            sBarkodReaderpluno = "" & sPath & sAracI & sFile & "\posgenel\DATA\CARIKOD.IDX"

        End If

        Dim bardosya1 As New FileInfo(sCariDosyaOzelAlan)

        If bardosya1.Exists Then
            bardosya1.Delete()
        End If

        Dim bardosya2 As New FileInfo(sBarkodReaderidx)
        If bardosya2.Exists Then
            bardosya2.Delete()
        End If
        Dim bardosya3 As New FileInfo(sBarkodReaderpluno)
        If bardosya3.Exists Then
            bardosya3.Delete()
        End If


        sCariReader = File.AppendText(sCariDosyaOzelAlan)
        Dim fsr5 As StreamWriter
        fsr5 = File.AppendText(sBarkodReaderidx)
        Dim fsr6 As StreamWriter
        fsr6 = File.AppendText(sBarkodReaderpluno)
        sayi = 0

        combobaglantisi = New OleDbConnection
        combobaglantisi.ConnectionString = connection
        comCommand = New OleDbCommand
        comCommand.CommandTimeout = 0
        comCommand.Connection = combobaglantisi
        combobaglantisi.Open()
        ' TRUNCATE empties the whole table, while the stock method deletes only the rows with IND
        ' above zero.
        comCommand.CommandText = "TRUNCATE TABLE BTBLINTERPOSIDX "
        comCommand.ExecuteNonQuery()
        combobaglantisi.Close()
        combobaglantisi.Open()
        Dim dscurrdset As DataSet
        dscurrdset = New DataSet
        dscurrdset = intercariler()

        ' sayi starts at 1 and rises only when a line is written, so SATIR equals the 1-based line
        ' number of that customer in CARI.DAT.
        sayi = 1

        Progress.ShowProgress(dscurrdset.Tables(0).Rows.Count, KeyCode.Sorgu_sDil("Cari Dosyası Oluşturuluyor...", KeyCode.sDil))
        Dim j As Integer = 0

        For Each row In dscurrdset.Tables(0).Rows
            ' lKrediLimiti is normalised through sorgu_sayi with default 0 in the row itself, so
            ' the comparison below can read it directly.
            row("lKrediLimiti") = sorgu_sayi(row.Item("lKrediLimiti"), 0)
            sCariDosyaCariKodu = degeruzunlukkontrol(Trim(row("sKodu").ToString), 20)
            sCariDosyaCariAdi = degeruzunlukkontrol(Trim(row("sAciklama")).ToString, 20)
            sAdres1 = degeruzunlukkontrol(Trim(row("sAdres1").ToString), 60)
            sVergiDairesi = degeruzunlukkontrol(Trim(row("sVergiDairesi").ToString), 15)
            sVergiNo = degeruzunlukkontrol(Trim(row("sVergiNo").ToString), 15)
            sIskonto = sayiuzunlukkontrol(CInt(row("nOzelIskontosu")), 2, "0")

            ' A blank sEhliyetNo gives "1" and a numeric one gives its value. Any other text keeps
            ' sVadeHesap from the previous row, which starts as "1".
            If Trim(row("sEhliyetNo")) = "" Then
                sVadeHesap = sayiuzunlukkontrol_deger("1", 2, "0")

            ElseIf IsNumeric(row("sEhliyetNo")) Then
                sVadeHesap = sayiuzunlukkontrol_deger(CInt(row("sEhliyetNo")), 2, "0")
            End If
            sozelkod = degeruzunlukkontrol("C", 20)

            sayac = sayiuzunlukkontrol(sayi, 6, "0")  'bu örnegin 000016 yazması için yapılmıştır.
            sFirmaKodu = ""
            cFirmaKodu = Trim(row.Item("nFirmaID"))
            sFirmaKodu = sayiuzunlukkontrol(cFirmaKodu, 6, "0") '000016 kodlarını üretiyor
            ' Customers with a positive credit limit whose balance has reached it are left out.
            ' With a limit of 500 and a balance of 600 the customer is skipped; a limit of 0 is
            ' always written.
            If sorgu_sayi(row.Item("lKrediLimiti"), 0) > 0 And sorgu_sayi(row.Item("lBakiye"), 0) >= row.Item("lKrediLimiti") Then

            Else
                ' The record ends with "C" followed by 19 spaces.
                sCariReader.WriteLine(1 & sFirmaKodu & sCariDosyaCariKodu & sCariDosyaCariAdi & sAdres1 & sVergiDairesi & sVergiNo & sIskonto & sVadeHesap & "C                   ")
                ' OleDb "?" placeholders are positional, so the AddWithValue order must match
                ' BARKOD, PLU, SATIR. PLU receives the trimmed nFirmaID, not the padded
                ' sFirmaKodu.
                comCommand.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO  BTBLINTERPOSIDX (BARKOD, PLU, SATIR) VALUES     (?, ?, ?)"
                comCommand.Parameters.Clear()
                comCommand.Parameters.AddWithValue("?", sCariDosyaCariKodu)
                comCommand.Parameters.AddWithValue("?", cFirmaKodu)
                comCommand.Parameters.AddWithValue("?", sayac)
                comCommand.ExecuteNonQuery()

                sayi = sayi + 1
                j = j + 1
            End If
        Next
        combobaglantisi.Close()
        sCariReader.Close()
        Progress.HideProgress()

        ' The index files are written only after the loop has filled the table and CARI.DAT is
        ' closed. Each CARIKOD.IDX line is the first column at width 20 followed by the second
        ' column.
        dscurrdset = interbarkodidx()
        For Each row In dscurrdset.Tables(0).Rows
            Dim indexCevir As Object
            indexCevir = row(0)
            sbarkodidx = row(1)
            fsr6.WriteLine(degeruzunlukkontrol(indexCevir, 20) & sbarkodidx)
        Next
        fsr6.Close()

        ' Each CARINO.IDX line is the trimmed first column passed to sayiuzunlukkontrol with width
        ' 6 and "0", followed by the second column.
        dscurrdset = interpluidx()
        For Each row In dscurrdset.Tables(0).Rows
            Dim stokKodu As Object
            stokKodu = Trim(row.Item(0))
            sbarkodidx = row(1)
            fsr5.WriteLine(sayiuzunlukkontrol(stokKodu, 6, "0") & sbarkodidx)
        Next

        fsr5.Close()
    End Sub

End Class
