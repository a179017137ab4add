' Three methods each turn the rows of dataset1.Tables(0) into a text file for a weighing scale,
' each with its own line layout. Each one deletes any file at path + ":" + sFile, creates it fresh
' for appending, resets the class-level counter sayi, and walks the rows under the Progress
' dialog. Only rows whose FIYAT1 is in range and whose trimmed sBarkod is numeric and five
' characters long are written. Price choice, Turkish-letter folding and the sGramaj prefix are
' shared, while field widths and separators differ. The third method then offers to write and
' start a batch file that hands the new file to an external transfer program.
Imports System.Data.OracleClient
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraVerticalGrid
Imports System.IO
Imports System.Management
Imports System.Data.SqlClient

Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Export.Pdf
Imports DevExpress.XtraGrid
Imports System.Drawing.Printing
Imports System.Drawing.Text

Partial Public Class AppYazarKasa
    ''' <summary>
    ''' Writes one fixed-width line per kept row: sGramaj + the five-digit barcode + "000000", a
    ''' space, the description padded or cut to 25 characters, then the price digits. With sGramaj
    ''' "27" and barcode "12345", the code part is "2712345000000".
    ''' </summary>
    Private Sub dosyaolustur_bizerba(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim _Drow As DataRow
        Dim _lFiyat As String = ""
        Dim _sAciklama As String = ""
        Dim _Str As String = ""
        Dim _Sonuc
        Dim fs2 As StreamWriter
        ' path is joined to sFile with a colon, so a drive letter "C" plus "\ETIKET.TXT" gives
        ' "C:\ETIKET.TXT".
        Dim fil_path As String = path + ":" + sFile
        Dim fil2 = New FileInfo(fil_path)

        ' Deleting first makes AppendText below start an empty file instead of adding to the
        ' previous run's output.
        If fil2.Exists Then
            fil2.Delete()
        Else

        End If
        fs2 = File.AppendText(fil_path)
        ' sayi is reset here so it counts only the rows written in this run.
        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim i As Integer = 0
        ' The Finally closes the writer and hides the progress dialog even when a row throws, for
        ' instance when a non-numeric sFiyatTipi reaches CDbl.
        Try
        For Each _Drow In dataset1.Tables(0).Rows
            ' Only prices strictly between 0 and 1000 are written. And does not short-circuit, so
            ' both comparisons run for every row.
            If _Drow("FIYAT1") > 0 And _Drow("FIYAT1") < 1000 Then
                Dim j As Integer
                If IsNumeric(_Drow("sBarkod")) = True Then
                    Dim bar As String = Trim(_Drow("sBarkod"))
                    Dim uzunluk As Integer
                    If IsDBNull(_Drow("sBarkod")) = True Then
                        uzunluk = 0
                    Else
                        uzunluk = bar.Length
                    End If

                    ' An sFiyatTipi of 1 always uses FIYAT1. Any other number prefers lFiyat and
                    ' falls back to FIYAT1 when lFiyat is 0. The range test above checks FIYAT1
                    ' even when lFiyat is the price written.
                    If CDbl(sFiyatTipi) <> 1 Then
                        If _Drow("lFiyat") = 0 Then
                            _lFiyat = _Drow("FIYAT1")
                        Else
                            _lFiyat = _Drow("lFiyat")
                        End If
                    Else
                        _lFiyat = _Drow("FIYAT1")
                    End If

                    ' Rows whose trimmed barcode is not exactly five characters are skipped and
                    ' are not counted in sayi.
                    If uzunluk = 5 Then
                        If Len(Trim(_Drow("sBarkod"))) = 5 Then
                            _Str = sGramaj
                            _Str = _Str + Trim(_Drow("sBarkod"))
                            _Str = _Str + "000000"
                        End If
                        ' The description is upper-cased with a leading space, and İ, Ş, Ç, Ğ, Ü
                        ' and Ö are folded to ASCII letters.
                        _sAciklama = " " + UCase(_Drow("sAciklama"))
                        _sAciklama = _sAciklama.Replace("İ", "I")
                        _sAciklama = _sAciklama.Replace("Ş", "S")
                        _sAciklama = _sAciklama.Replace("Ç", "C")
                        _sAciklama = _sAciklama.Replace("Ğ", "G")
                        _sAciklama = _sAciklama.Replace("Ü", "U")
                        _sAciklama = _sAciklama.Replace("Ö", "O")
                        Dim k As Integer
                        Dim a As Integer = 25
                        Dim uz As Integer = Len(_sAciklama)
                        ' Each Insert at index uz lands at the end of the original text, so the
                        ' loop appends k spaces: " ELMA" (5 characters) gets 20 spaces to reach
                        ' 25. Longer text is cut to 25.
                        If Len(_sAciklama) < 25 Then
                            k = a - uz
                            For j = 1 To k
                                _sAciklama = _sAciklama.Insert(uz, " ")
                            Next j
                        Else
                            _sAciklama = Microsoft.VisualBasic.Left(_sAciklama, 25)
                        End If
                        ' Both separators are stripped from the two-decimal price, so 12.5 becomes
                        ' "1250" in any culture. That digit string goes to sayiuzunlukkontrol with
                        ' width 8 and fill "0".
                        _Sonuc = sayiuzunlukkontrol(FormatNumber(_lFiyat, 2).Replace(".", "").Replace(",", ""), 8, "0")
                        fs2.WriteLine(_Str + " " + _sAciklama & _Sonuc)
                        sayi = sayi + 1
                    End If
                End If
            Else
            End If
            ' i counts every row, kept or skipped, so the progress bar reaches the row count given
            ' to ShowProgress.
            i = i + 1
            Progress.Progress(i, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) + _Drow("sKodu").ToString + Chr(9) + KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) + _Drow("sAciklama").ToString)
        Next
        Finally
        fs2.Close()
        Progress.HideProgress()
        End Try
    End Sub

    ''' <summary>
    ''' Writes colon-separated lines with four fields: the last nine characters of nStokID through
    ''' degeruzunlukkontrol, then sGramaj + barcode + eight spaces, then the description padded or
    ''' cut to 50 characters with no leading space, then the price with a comma as decimal mark.
    ''' </summary>
    Private Sub dosyaolustur_AveryBarkel(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim _Drow As DataRow
        Dim _Urun As String = ""
        Dim _sAciklama As String = ""
        Dim _Str As String = ""
        Dim _Sonuc
        Dim Fiyat As String = ""
        Dim fs2 As StreamWriter
        Dim fil_path As String = path + ":" + sFile
        Dim fil2 = New FileInfo(fil_path)

        If fil2.Exists Then
            fil2.Delete()
        Else

        End If
        fs2 = File.AppendText(fil_path)
        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim i As Integer = 0
        Try
        For Each _Drow In dataset1.Tables(0).Rows
            ' Uses the same price range, barcode checks and price choice as the first method.
            If _Drow("FIYAT1") > 0 And _Drow("FIYAT1") < 1000 Then
                Dim j As Integer
                If IsNumeric(_Drow("sBarkod")) = True Then
                    Dim bar As String = Trim(_Drow("sBarkod"))
                    Dim uzunluk As Integer
                    If IsDBNull(_Drow("sBarkod")) = True Then
                        uzunluk = 0
                    Else
                        uzunluk = bar.Length
                    End If

                    If CDbl(sFiyatTipi) <> 1 Then
                        If _Drow("lFiyat") = 0 Then
                            Fiyat = _Drow("FIYAT1")
                        Else
                            Fiyat = _Drow("lFiyat")
                        End If
                    Else
                        Fiyat = _Drow("FIYAT1")
                    End If

                    If uzunluk = 5 Then
                        If Len(Trim(_Drow("sBarkod"))) = 5 Then
                            _Str = sGramaj
                            _Str = _Str + Trim(_Drow("sBarkod"))
                            _Str = _Str + "        "
                        End If
                        _sAciklama = UCase(_Drow("sAciklama"))
                        _sAciklama = _sAciklama.Replace("İ", "I")
                        _sAciklama = _sAciklama.Replace("Ş", "S")
                        _sAciklama = _sAciklama.Replace("Ç", "C")
                        _sAciklama = _sAciklama.Replace("Ğ", "G")
                        _sAciklama = _sAciklama.Replace("Ü", "U")
                        _sAciklama = _sAciklama.Replace("Ö", "O")
                        Dim a As Integer = 50
                        Dim k As Integer
                        Dim uz As Integer = Len(_sAciklama)
                        If Len(_sAciklama) < 50 Then
                            k = a - uz
                            For j = 1 To k
                                _sAciklama = _sAciklama.Insert(uz, " ")
                            Next j
                        Else
                            _sAciklama = Microsoft.VisualBasic.Left(_sAciklama, 50)
                        End If
                        ' Right keeps the last nine characters of nStokID, so a longer ID loses
                        ' its leading digits before degeruzunlukkontrol receives width 9.
                        _Urun = degeruzunlukkontrol(Microsoft.VisualBasic.Right(_Drow("nStokID"), 9), 9)

                        ' The price is padded to width 12 before the separators change, so the
                        ' final length can differ. The price is formatted with "," grouping and "."
                        ' decimals, so 1234.5 becomes "1,234.50" and then "1234,50", whatever the
                        ' current culture's separators are.
                        _Sonuc = sayiuzunlukkontrol_deger(CDbl(Fiyat).ToString("N2", System.Globalization.CultureInfo.InvariantCulture), 12, " ")
                        _Sonuc = _Sonuc.Replace(",", "")
                        _Sonuc = _Sonuc.Replace(".", ",")
                        ' sayi is raised after the write, so it equals the number of lines in the
                        ' file.
                        fs2.WriteLine(_Urun + ":" + _Str + ":" + _sAciklama + ":" & _Sonuc)
                        sayi = sayi + 1
                    End If
                End If
            Else
            End If
            i = i + 1
            Progress.Progress(i, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) + _Drow("sKodu").ToString + Chr(9) + KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) + _Drow("sAciklama").ToString)
        Next
        Finally
        fs2.Close()
        Progress.HideProgress()
        End Try
    End Sub
    ''' <summary>
    ''' Writes two tab-separated records per kept row that share a five-digit id taken from sayi: a
    ''' WHFA record with the price digits and item code, and a WHHA record with the description. The
    ''' price ceiling here is 1000000000, and the description is neither padded nor cut.
    ''' </summary>
    Private Sub dosyaolusturDIGISM80(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim _Drow As DataRow
        Dim _Urun As String = ""
        Dim _sAciklama As String = ""
        Dim _Sonuc
        Dim Fiyat
        Dim fs2 As StreamWriter
        Dim fil_path As String = path + ":" + sFile
        Dim fil2 = New FileInfo(fil_path)

        If fil2.Exists Then
            fil2.Delete()
        Else

        End If
        fs2 = File.AppendText(fil_path)
        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim i As Integer = 0
        Try
        For Each _Drow In dataset1.Tables(0).Rows
            If _Drow("FIYAT1") > 0 And _Drow("FIYAT1") < 1000000000 Then
                If IsNumeric(_Drow("sBarkod")) = True Then
                    Dim bar As String = Trim(_Drow("sBarkod"))
                    Dim uzunluk As Integer
                    If IsDBNull(_Drow("sBarkod")) = True Then
                        uzunluk = 0
                    Else
                        uzunluk = bar.Length
                    End If

                    If CDbl(sFiyatTipi) <> 1 Then
                        If _Drow("lFiyat") = 0 Then
                            Fiyat = _Drow("FIYAT1")
                        Else
                            Fiyat = _Drow("lFiyat")
                        End If
                    Else
                        Fiyat = _Drow("FIYAT1")
                    End If

                    If uzunluk = 5 Then
                        If Len(Trim(_Drow("sBarkod"))) = 5 Then
                            _Urun = sGramaj
                            _Urun = _Urun + Trim(_Drow("sBarkod"))
                            ' The item code is sGramaj + the five-digit barcode + "0000001".
                            _Urun = _Urun + "0000001"
                        End If
                        ' sRenkAdi is appended after a space before upper-casing and folding, and
                        ' a trailing space is added afterwards.
                        _sAciklama = UCase(_Drow("sAciklama") + " " + _Drow("sRenkAdi"))
                        _sAciklama = _sAciklama.Replace("İ", "I")
                        _sAciklama = _sAciklama.Replace("Ş", "S")
                        _sAciklama = _sAciklama.Replace("Ç", "C")
                        _sAciklama = _sAciklama.Replace("Ğ", "G")
                        _sAciklama = _sAciklama.Replace("Ü", "U")
                        _sAciklama = _sAciklama.Replace("Ö", "O")
                        _sAciklama = _sAciklama + " "
                        ' FormatNumber follows the current culture, and removing both separators
                        ' leaves only digits: 1234.5 gives "123450".
                        _Sonuc = FormatNumber(Fiyat, 2)
                        _Sonuc = _Sonuc.Replace(".", "")
                        _Sonuc = _Sonuc.Replace(",", "")
                        ' sayi is raised before the id is built, so ids start at 1.
                        sayi = sayi + 1
                        Dim id As String = ""
                        ' Zero-pads sayi to five digits: 7 gives "00007", and 342 gives "00342".
                        If sayi < 10 Then
                            id = "0000" + sayi.ToString
                        ElseIf sayi < 100 Then
                            id = "000" + sayi.ToString
                        ElseIf sayi < 1000 Then
                            id = "00" + sayi.ToString
                        ElseIf sayi < 10000 Then
                            id = "0" + sayi.ToString
                        End If
                        ' The first record holds the id, the price after "B" and the item code
                        ' after "F". Every field, including the last, ends with a tab.
                        fs2.WriteLine("WHFA" + id + Chr(9) + "B" & _Sonuc & Chr(9) & "C17" & Chr(9) & "E5" & Chr(9) & "F" & _Urun & Chr(9) & "G997" & Chr(9) & "H000" & Chr(9) & "K000" & Chr(9) & "Q7400" & Chr(9))
                        ' The second record reuses the same id, which pairs the description with
                        ' the price record above.
                        fs2.WriteLine("WHHA" + id + Chr(9) + "B1" + Chr(9) + "C7" + Chr(9) + "D" + _sAciklama + Chr(9))
                    End If
                End If
            Else
            End If
            i = i + 1
            Progress.Progress(i, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) + _Drow("sKodu").ToString + Chr(9) + KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) + _Drow("sAciklama").ToString)
        Next
        Finally
        fs2.Close()
        Progress.HideProgress()
        End Try
        '========================================  DİĞİ SM 80 İÇİN ÖZEL AKTARM DAHİL EDİLDİ=====================================================================

        DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Terazi Dosyası Oluşturuldu  : ", KeyCode.sDil) + fil_path, KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' These prompts run only after the loop finishes. An exception in the loop passes through
        ' the Finally and leaves the method before either message appears.
        If DevExpress.XtraEditors.XtraMessageBox.Show(KeyCode.Sorgu_sDil("Teraziye Göndermek İstiyormusunuz..?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' AppendText does not create folders, so C:\SM80 must already exist for the batch file
            ' to be written.
            Dim path2 As String = "C:\SM80\brkdtransfer.bat"
            Dim fil_path2 As String = path2
            Dim fil_bat = New FileInfo(fil_path2)
            ' Any old batch file is deleted so the file holds only this run's commands.
            If fil_bat.Exists Then
                fil_bat.Delete()
            Else
            End If
            Dim fs_bat As StreamWriter
            fs_bat = File.AppendText(fil_path2)
            fs_bat.WriteLine("@echo off")
            fs_bat.WriteLine("ECHO LUTFEN ISLEMIN BITMESINI BEKLEYINIZ...!")
            ' The echoed total is sayi, which is the number of products, not the
            ' two-lines-per-product line count.
            fs_bat.WriteLine("ECHO Toplam Gonderilecek Urun Sayisi :" & sayi & "")
            fs_bat.WriteLine("C:")
            fs_bat.WriteLine("cd\SM80")
            ' The commands after cd run inside C:\SM80, so FIS3D and the COMLOG and POS names are
            ' relative to that folder.
            fs_bat.WriteLine("FIS3D S3 02:01 terazi")
            fs_bat.WriteLine("DEL COMLOG")
            fs_bat.WriteLine("MD POS")
            fs_bat.Close()
            ' Process.Start launches the batch and returns without waiting, so this method ends
            ' while the transfer may still be running.
            System.Diagnostics.Process.Start(path2)
        Else
        End If
    End Sub

End Class
