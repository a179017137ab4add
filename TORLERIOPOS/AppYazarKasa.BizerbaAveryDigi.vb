' These methods turn the rows of dataset1.Tables(0) into three different fixed-layout text export
' files. Each one deletes any file at the path that yol returns, opens a fresh writer, and walks
' every row while Progress reports each step. A row is written only if FIYAT1 lies within that
' method's range and sBarkod is numeric and five characters long after trimming. The class-level
' counter sayi is reset at the start and counts written products. Only dosyaolusturDIGISM80 goes
' further: it asks the user, then writes a batch file and runs it.
Imports System.IO
Imports DevExpress.XtraEditors

Partial Public Class AppYazarKasa

    Private Sub dosyaolustur_bizerba(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim sBarkod As String = ""
        Dim sAciklama As String = ""
        Dim sFiyat As String = ""

        Dim sTerazifile As System.IO.StreamWriter
        Dim path_ As String
        ' The folder and file name are joined with a colon, and the combined string goes through
        ' yol to get the real path.
        path_ = yol(path & ":" & sFile)
        Dim myFile As New FileInfo(path_)
        ' The old file is deleted first because AppendText would otherwise add the new lines after
        ' the old contents.
        If myFile.Exists() Then
            myFile.Delete()
        End If

        sTerazifile = File.AppendText(path_)


        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim sayac As Integer = 0
        Try
        For Each drow As DataRow In dataset1.Tables(0).Rows
            ' Rows priced zero or below, or 1000 and above, are skipped but still counted in
            ' progress. Both comparisons run because And does not short-circuit.
            If drow("FIYAT1") > 0 And drow("FIYAT1") < 1000 Then
                If IsNumeric(drow("sBarkod")) Then
                    Dim length As Integer
                    Dim sBarkodString As String = Trim(drow("sBarkod"))
                    If IsDBNull(drow("sBarkod")) Then
                        length = 0
                    Else
                        length = sBarkodString.Length
                    End If

                    ' sFiyatTipi is a String compared with the number 1. For any other value,
                    ' lFiyat is used unless it is zero. For example, lFiyat 0 with FIYAT1 12.5
                    ' gives 12.5.
                    If sFiyatTipi <> 1 Then
                        If drow("lFiyat") = 0 Then
                            sFiyat = drow("FIYAT1")
                        Else
                            sFiyat = drow("lFiyat")
                        End If
                    Else
                        sFiyat = drow("FIYAT1")
                    End If
                    ' Only five-character barcodes produce an output line. Rows with other lengths
                    ' fall through without writing and without incrementing sayi.
                    If length = 5 Then
                        If Len(Trim(drow("sBarkod"))) = 5 Then
                            ' The prefix, code and zero suffix are joined. For example, sGramaj
                            ' "27" with code "12345" gives "2712345000000".
                            sBarkod = sGramaj
                            sBarkod += Trim(drow("sBarkod"))
                            sBarkod += "000000"

                        End If
                        ' The name gets a leading space and is upper-cased. Each Turkish letter is
                        ' then replaced by its ASCII base letter so the record holds only plain
                        ' characters.
                        sAciklama = " " + UCase(drow("sAciklama"))
                        sAciklama = sAciklama.Replace("İ", "I")
                        sAciklama = sAciklama.Replace("Ş", "S")
                        sAciklama = sAciklama.Replace("Ç", "C")
                        sAciklama = sAciklama.Replace("Ğ", "G")
                        sAciklama = sAciklama.Replace("Ü", "U")
                        sAciklama = sAciklama.Replace("Ö", "O")

                        ' The name is forced to exactly 25 characters. For example, " ELMA" (5
                        ' chars) gets 20 spaces added, and anything longer is cut to the first 25.
                        Dim lenud As Integer = 25

                        Dim sUdLen As Integer = Len(sAciklama)
                        If Len(sAciklama) < 25 Then
                            Dim sSayi As Integer = lenud - sUdLen
                            ' Every insert lands at the original text length, so the added spaces
                            ' always follow the text, which amounts to right-padding.
                            For sAci As Integer = 1 To sSayi
                                sAciklama = sAciklama.Insert(sUdLen, " ")
                            Next
                        Else
                            sAciklama = Strings.Left(sAciklama, 25)
                        End If

                        ' The price is formatted to two decimals and both separators are stripped,
                        ' so 12.5 becomes "1250". That digit string is passed to
                        ' sayiuzunlukkontrol with width 8 and fill "0".
                        Dim fiyat = sayiuzunlukkontrol(FormatNumber(sFiyat, 2).Replace(".", "").Replace(",", ""), 8, "0")

                        ' Each record is the barcode, one space, the 25-character name and the
                        ' price digits, with no separator before the price.
                        sTerazifile.WriteLine((sBarkod + " " + sAciklama) & fiyat)

                        sayi += 1
                    End If
                End If
            Else

            End If

            ' The counter advances for every row, written or skipped, so progress matches the row
            ' count given to ShowProgress.
            sayac += 1
            Progress.Progress(sayac, Sorgu_sDil("StokKodu:", KeyCode.sDil) & drow("sKodu").ToString() & vbTab & Sorgu_sDil("Adı:", KeyCode.sDil) & drow("sAciklama").ToString())

        Next
        Finally
        ' Finally closes the writer and hides progress even when a row conversion throws, which
        ' leaves a partly written file.
        sTerazifile.Close()
        Progress.HideProgress()
        End Try
    End Sub
    Private Sub dosyaolustur_AveryBarkel(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim sBarkod As String = ""
        Dim sDuzenlenmisBarkod As String = ""
        Dim sAciklama As String = ""
        Dim sFiyat As String = ""

        Dim sTerazifile As System.IO.StreamWriter
        Dim path_ As String
        path_ = yol(path & ":" & sFile)
        Dim myFile As New FileInfo(path_)
        If myFile.Exists() Then
            myFile.Delete()
        End If

        sTerazifile = File.AppendText(path_)


        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim sayac As Integer = 0
        Try
        For Each drow As DataRow In dataset1.Tables(0).Rows
            If drow("FIYAT1") > 0 And drow("FIYAT1") < 1000 Then
                If IsNumeric(drow("sBarkod")) Then
                    Dim length As Integer
                    Dim sBarkodString As String = Trim(drow("sBarkod"))
                    If IsDBNull(drow("sBarkod")) Then
                        length = 0
                    Else
                        length = sBarkodString.Length
                    End If

                    If sFiyatTipi <> 1 Then
                        If drow("lFiyat") = 0 Then
                            sFiyat = drow("FIYAT1")
                        Else
                            sFiyat = drow("lFiyat")
                        End If
                    Else
                        sFiyat = drow("FIYAT1")
                    End If
                    If length = 5 Then
                        If Len(Trim(drow("sBarkod"))) = 5 Then
                            sDuzenlenmisBarkod = sGramaj
                            sDuzenlenmisBarkod += Trim(drow("sBarkod"))
                            ' This layout pads the code with eight spaces rather than zeros, so
                            ' "27" and "12345" give "2712345" followed by eight spaces.
                            sDuzenlenmisBarkod += "        "

                        End If
                        ' Unlike the first layout, the name has no leading space and is padded or
                        ' cut to 50 characters.
                        sAciklama = UCase(drow("sAciklama"))
                        sAciklama = sAciklama.Replace("İ", "I")
                        sAciklama = sAciklama.Replace("Ş", "S")
                        sAciklama = sAciklama.Replace("Ç", "C")
                        sAciklama = sAciklama.Replace("Ğ", "G")
                        sAciklama = sAciklama.Replace("Ü", "U")
                        sAciklama = sAciklama.Replace("Ö", "O")

                        Dim lenud As Integer = 50

                        Dim sUdLen As Integer = Len(sAciklama)
                        If Len(sAciklama) < 50 Then
                            Dim sSayi As Integer = lenud - sUdLen
                            For sAci As Integer = 1 To sSayi
                                sAciklama = sAciklama.Insert(sUdLen, " ")
                            Next
                        Else
                            sAciklama = Strings.Left(sAciklama, 50)
                        End If

                        ' The last nine characters of nStokID are passed to degeruzunlukkontrol
                        ' with length 9 to form the first field.
                        sBarkod = degeruzunlukkontrol(Microsoft.VisualBasic.Right(drow("nStokID"), 9), 9)
                        ' After the width step, commas are removed and then dots become commas:
                        ' the invariant "1,234.50" becomes "1234,50" in any culture.
                        Dim fiyat = sayiuzunlukkontrol_deger(CDec(sFiyat).ToString("#,##0.00", Globalization.CultureInfo.InvariantCulture), 12, " ")
                        fiyat = fiyat.Replace(",", "")
                        fiyat = fiyat.Replace(".", ",")

                        ' Fields are joined with colons in this order: ID field, padded code,
                        ' 50-character name, price.
                        sTerazifile.WriteLine(sBarkod + ":" + sDuzenlenmisBarkod + ":" + sAciklama + ":" & fiyat)

                        sayi += 1
                    End If
                End If
            Else

            End If

            sayac += 1
            Progress.Progress(sayac, Sorgu_sDil("StokKodu:", KeyCode.sDil) & drow("sKodu").ToString() & vbTab & Sorgu_sDil("Adı:", KeyCode.sDil) & drow("sAciklama").ToString())

        Next
        Finally
        sTerazifile.Close()
        Progress.HideProgress()
        End Try
    End Sub

    Private Sub dosyaolusturDIGISM80(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim sBarkod As String = ""
        Dim sAciklama As String = ""
        Dim sFiyat
        Dim sTerazifile As System.IO.StreamWriter
        Dim path_ As String
        path_ = yol(path & ":" & sFile)
        Dim myFile As New FileInfo(path_)
        If myFile.Exists() Then
            myFile.Delete()
        End If

        sTerazifile = File.AppendText(path_)



        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim sayac As Integer = 0
        Try
        For Each drow As DataRow In dataset1.Tables(0).Rows
            ' This layout accepts prices up to just under 1000000000 instead of 1000.
            If drow("FIYAT1") > 0 And drow("FIYAT1") < 1000000000 Then
                If IsNumeric(drow("sBarkod")) Then
                    Dim length As Integer
                    Dim sBarkodString As String = Trim(drow("sBarkod"))
                    If IsDBNull(drow("sBarkod")) Then
                        length = 0
                    Else
                        length = sBarkodString.Length
                    End If

                    If sFiyatTipi <> 1 Then
                        If drow("lFiyat") = 0 Then
                            sFiyat = drow("FIYAT1")
                        Else
                            sFiyat = drow("lFiyat")
                        End If
                    Else
                        sFiyat = drow("FIYAT1")
                    End If

                    If length = 5 Then
                        If Len(Trim(drow("sBarkod"))) = 5 Then
                            sBarkod = sGramaj
                            sBarkod += Trim(drow("sBarkod"))
                            ' The suffix here is "0000001", so "27" and "12345" give
                            ' "27123450000001".
                            sBarkod += "0000001"

                        End If
                        ' The colour name is appended to the product name. The text is not padded
                        ' or truncated and ends with one added space.
                        sAciklama = UCase(drow("sAciklama") + " " + drow("sRenkAdi"))
                        sAciklama = sAciklama.Replace("İ", "I")
                        sAciklama = sAciklama.Replace("Ş", "S")
                        sAciklama = sAciklama.Replace("Ç", "C")
                        sAciklama = sAciklama.Replace("Ğ", "G")
                        sAciklama = sAciklama.Replace("Ü", "U")
                        sAciklama = sAciklama.Replace("Ö", "O")
                        sAciklama += " "
                        ' Separators are removed after formatting, so 12.5 becomes "1250" with no
                        ' width step.
                        Dim fiyat = FormatNumber(sFiyat, 2)
                        fiyat = fiyat.Replace(".", "")
                        fiyat = fiyat.Replace(",", "")
                        ' sayi is incremented before use, so the first written product is numbered
                        ' 1.
                        sayi += 1
                        Dim preclear As String = ""
                        ' The record number is zero-padded to five digits, so 7 becomes "00007"
                        ' and 123 becomes "00123". From 10000 on, no branch matches and preclear
                        ' stays empty.
                        If sayi < 10 Then
                            preclear = "0000" & sayi.ToString
                        ElseIf sayi < 100 Then
                            preclear = "000" & sayi.ToString
                        ElseIf sayi < 1000 Then
                            preclear = "00" & sayi.ToString
                        ElseIf sayi < 10000 Then
                            preclear = "0" & sayi.ToString
                        End If

                        ' Each product produces two tab-separated lines that share the same
                        ' number. This first line carries the price in the B field and the barcode
                        ' in the F field, and each field starts with its letter code.
                        sTerazifile.WriteLine("WHFA" & preclear & vbTab & "B" & fiyat & vbTab & "C17" & vbTab & "E5" & vbTab & "F" & sBarkod & vbTab & "G997" & vbTab & "H000" & vbTab & "K000" & vbTab & "Q7400" & vbTab)
                        ' The second line carries the description in its D field.
                        sTerazifile.WriteLine("WHHA" & preclear & vbTab & "B1" & vbTab & "C7" & vbTab & "D" & sAciklama & vbTab)
                    End If
                End If
            Else

            End If

            sayac += 1
            Progress.Progress(sayac, Sorgu_sDil("StokKodu:", KeyCode.sDil) & drow("sKodu").ToString() & vbTab & Sorgu_sDil("Adı:", KeyCode.sDil) & drow("sAciklama").ToString())

        Next
        Finally
        sTerazifile.Close()
        Progress.HideProgress()
        End Try
        ' This notice and the prompt run only after the loop and Finally finish without an
        ' exception.
        XtraMessageBox.Show(Sorgu_sDil("Terazi Dosyası Oluşturuldu  : ", KeyCode.sDil) & path_, Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        If XtraMessageBox.Show(Sorgu_sDil("Teraziye Göndermek İstiyormusunuz..?", KeyCode.sDil), Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The batch file is deleted and rebuilt on each send, so its count line always matches
            ' this run's sayi.
            Dim batname = yol("C:\SM80\brkdtransfer.bat")
            Dim batfile As FileInfo = New FileInfo(batname)
            If batfile.Exists Then
                batfile.Delete()
            End If
            Dim TerBatFile As System.IO.StreamWriter
            TerBatFile = File.AppendText(batname)

            TerBatFile.WriteLine("@echo off")
            TerBatFile.WriteLine("ECHO LUTFEN ISLEMIN BITMESINI BEKLEYINIZ...!")
            ' The echoed total is the number of products written, not the number of rows read.
            TerBatFile.WriteLine("ECHO Toplam Gonderilecek Urun Sayisi :" & sayi & "")
            TerBatFile.WriteLine("C:")
            TerBatFile.WriteLine("cd\SM80")
            TerBatFile.WriteLine("FIS3D S3 02:01 terazi")
            TerBatFile.WriteLine("DEL COMLOG")
            TerBatFile.WriteLine("MD POS")
            TerBatFile.Close()
            ' The finished batch path is handed to baslat once the writer has been closed.
            baslat(batname)
        End If

    End Sub
End Class
