' Exports rows of the first table of dataset1 into text files in three fixed-width layouts: CAS,
' Olivetti and Ishida, with an optional Toledo variant of the Ishida layout. Each method builds
' the target path with yol, deletes any old file and opens a fresh one. It then keeps rows whose
' FIYAT1 lies strictly between 0 and 1,000,000,000 and whose sBarkod is numeric. From those rows
' only five-character barcodes produce a record. The Progress bar advances on every row, skipped
' ones included, and is hidden in Finally together with the writer. The class field sayi is
' shared: two of the methods reset it and count with it, so dataset1 must be filled before any
' call.
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class AppYazarKasa

    ''' <summary>
    ''' Produces the CAS layout: every record is appended to the string veri and the file receives
    ''' them all in a single WriteLine after the loop, so records have no line breaks between them.
    ''' </summary>
    Private Sub dosyaolusturCASLP15R(ByVal spath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim sayifaz As String = ""
        Dim sTitle As String = ""
        Dim barkodtuzenle As String = ""
        Dim dr As DataRow
        Dim fiyatyaz As Object
        Dim fyt As Object
        Dim sira As Integer
        Dim plu1 = ":"
        ' For the four \\tsclient shares the colon is dropped so the file name joins the share
        ' path directly; any other spath gets a colon, as a drive letter "C" would become "C:"
        ' followed by sFile.
        If spath = "\\tsclient\C" Or spath = "\\tsclient\D" Or spath = "\\tsclient\E" Or spath = "\\tsclient\F" Then
            plu1 = ""
        End If
        Dim sDosyaYolu As String = yol(spath & plu1 & sFile)
        Dim file As New IO.FileInfo(sDosyaYolu)
        ' Deleting first matters because AppendText would otherwise add to the previous export
        ' instead of starting an empty file.
        If file.Exists Then
            file.Delete()
        Else
        End If
        Dim sw As IO.StreamWriter = IO.File.AppendText(sDosyaYolu)
        Try
        ' sayi is a class field, reset here so the record numbering starts at 1 for every file.
        sayi = 0
        Dim veri As String = ""
        Progress.ShowProgress(Me.dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        sira = 0
        For Each dr In Me.dataset1.Tables(0).Rows
            If dr("FIYAT1") > 0 And dr("FIYAT1") < 1000000000 Then
                If IsNumeric(dr.Item("sBarkod")) Then

                    ' The counter rises before the five-character check below, so a numeric
                    ' barcode of another length uses up a number and leaves a gap in the
                    ' numbering.
                    sayi = sayi + 1
                    ' Right-aligns the counter in four characters, for example 7 becomes "   7"
                    ' and 42 becomes "  42". Counts from 1000 are written without padding.
                    If sayi < 10 Then
                        barkodtuzenle = "   "
                        barkodtuzenle = barkodtuzenle & sayi
                    ElseIf sayi < 100 Then
                        barkodtuzenle = "  "
                        barkodtuzenle = barkodtuzenle & sayi
                    ElseIf sayi < 1000 Then
                        barkodtuzenle = " "
                        barkodtuzenle = barkodtuzenle & sayi
                    Else
                        barkodtuzenle = "" & sayi
                    End If

                    Dim barkod As String = Trim(dr.Item("sBarkod"))
                    Dim botesitime As Integer
                    If IsDBNull(dr.Item("sBarkod")) Then
                        botesitime = 0
                    Else
                        botesitime = barkod.Length
                    End If
                    ' sFiyatTipi is a string compared numerically with 1; for any other type
                    ' lFiyat is used unless it is zero, in which case FIYAT1 is the fallback.
                    If sFiyatTipi <> 1 Then
                        If dr("lFiyat") = 0 Then
                            fyt = dr("FIYAT1")
                        Else
                            fyt = dr("lFiyat")
                        End If
                    Else
                        fyt = dr("FIYAT1")
                    End If
                    ' Only five-character barcodes yield a record; inside this block the inner
                    ' length check always passes, so sayifaz here is just the trimmed barcode.
                    If botesitime = 5 Then
                        If Len(Trim(dr.Item("sBarkod"))) = 5 Then
                            sayifaz = ""
                            sayifaz = sayifaz & Trim(dr.Item("sBarkod"))
                        End If

                        sTitle = UCase(dr("sAciklama") + " " + dr("sRenkAdi"))


                        ' UCase runs first, so only the uppercase Turkish letters need mapping to
                        ' their plain Latin counterparts.
                        sTitle = sTitle.Replace("İ", "I")
                        sTitle = sTitle.Replace("Ş", "S")
                        sTitle = sTitle.Replace("Ç", "C")
                        sTitle = sTitle.Replace("Ğ", "G")
                        sTitle = sTitle.Replace("Ü", "U")
                        sTitle = sTitle.Replace("Ö", "O")

                        Dim gorsel As Integer
                        Dim uzunluk As Integer
                        gorsel = 56
                        uzunluk = Len(sTitle)


                        ' Spaces are inserted at the original end index, so they trail the text: a
                        ' 13-character title gets 43 spaces to reach 56, and anything longer is
                        ' cut to its first 56 characters.
                        If Len(sTitle) < 56 Then
                            Dim yaz As Integer
                            yaz = gorsel - uzunluk
                            For i As Integer = 1 To yaz
                                sTitle = sTitle.Insert(uzunluk, " ")
                            Next
                        Else
                            sTitle = Microsoft.VisualBasic.Left(sTitle, 56)
                        End If
                        ' FormatNumber gives two decimals and both '.' and ',' are stripped, which
                        ' yields the price in hundredths whatever the culture: 12.5 becomes "1250"
                        ' and 1234.5 becomes "123450"; the digits then go to sayiuzunlukkontrol
                        ' with width 7 and fill "0".
                        fiyatyaz = sayiuzunlukkontrol(FormatNumber(fyt, 2).Replace(".", "").Replace(",", ""), 7, "0")
                        ' Record layout: four-character counter, 56-character title, price, fixed
                        ' zero fields, then the barcode.
                        veri += barkodtuzenle & sTitle & fiyatyaz & "0" & "  " & 0 & "   0" & sayifaz & 0 & " 000"

                    End If

                End If
            End If
            sira = sira + 1
            Progress.Progress(sira, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) & dr("sKodu").ToString & vbTab & KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) & dr("sAciklama").ToString)
        Next
        sw.WriteLine(veri)

        Finally
        ' Finally closes the writer and hides the progress even when a row throws, for example on
        ' converting a DBNull column.
        sw.Close()
        Progress.HideProgress()
        End Try

    End Sub
    ''' <summary>
    ''' Produces the Olivetti layout: one tab-separated line per record, written as it is built.
    ''' </summary>
    Private Sub dosyaolusturOLIVETTILP15(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim sayifaz As String = ""
        Dim sTitle As String = ""
        Dim barkodtuzenle As String = ""
        Dim dr As DataRow
        Dim fiyatyaz As Object
        Dim fyt As Object
        Dim sira As Integer
        ' Here a colon is always inserted, with no \\tsclient exception, and an empty result from
        ' yol falls back to a fixed path under c:\terazi.
        Dim file1 As String = yol(path & ":" & sFile)
        If file1 = "" Then
            file1 = "c:\terazi\terazi.plu"
        End If
        Dim file As New IO.FileInfo(file1)
        If file.Exists Then
            file.Delete()
        Else

        End If
        Dim sw As IO.StreamWriter = IO.File.AppendText(file1)
        Try
        ' Local counter for this layout; the shared field sayi is neither reset nor changed by
        ' this method.
        Dim satirsayi As Integer = 0
        Progress.ShowProgress(Me.dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        sira = 0
        satirsayi = 0
        For Each dr In dataset1.Tables(0).Rows
            If dr("FIYAT1") > 0 And dr("FIYAT1") < 1000000000 Then
                If IsNumeric(dr.Item("sBarkod")) Then

                    satirsayi = satirsayi + 1
                    If satirsayi < 10 Then
                        barkodtuzenle = "   "
                        barkodtuzenle = barkodtuzenle & satirsayi
                    ElseIf satirsayi < 100 Then
                        barkodtuzenle = "  "
                        barkodtuzenle = barkodtuzenle & satirsayi
                    ElseIf satirsayi < 1000 Then
                        barkodtuzenle = " "
                        barkodtuzenle = barkodtuzenle & satirsayi
                    Else
                        barkodtuzenle = "" & satirsayi
                    End If

                    Dim barkod As String = Trim(dr.Item("sBarkod"))
                    Dim botesitime As Integer
                    If IsDBNull(dr.Item("sBarkod")) Then
                        botesitime = 0
                    Else
                        botesitime = barkod.Length
                    End If

                    If sFiyatTipi <> 1 Then
                        If dr("lFiyat") = 0 Then
                            fyt = dr("FIYAT1")
                        Else
                            fyt = dr("lFiyat")
                        End If
                    Else
                        fyt = dr("FIYAT1")
                    End If
                    If botesitime = 5 Then
                        If Len(Trim(dr.Item("sBarkod"))) = 5 Then
                            sayifaz = sGramaj
                            sayifaz = sayifaz & Trim(dr.Item("sBarkod"))
                            sayifaz = sayifaz & "000000"
                        End If

                        sTitle = "" + UCase(dr("sAciklama"))
                        sTitle = sTitle.Replace("İ", "I")
                        sTitle = sTitle.Replace("Ş", "S")
                        sTitle = sTitle.Replace("Ç", "C")
                        sTitle = sTitle.Replace("Ğ", "G")
                        sTitle = sTitle.Replace("Ü", "U")
                        sTitle = sTitle.Replace("Ö", "O")

                        Dim gorsel As Integer
                        Dim uzunluk As Integer
                        ' The title width is 28 here, and the title holds sAciklama only, without
                        ' the colour name.
                        gorsel = 28
                        uzunluk = Len(sTitle)


                        If Len(sTitle) < 28 Then
                            Dim yaz As Integer
                            yaz = gorsel - uzunluk
                            For i As Integer = 1 To yaz
                                sTitle = sTitle.Insert(uzunluk, " ")
                            Next
                        Else
                            sTitle = Microsoft.VisualBasic.Left(sTitle, 28)
                        End If
                        ' The price comes from the column named by sFiyatTipi, so "2" reads
                        ' FIYAT2, not from fyt; it is formatted in hundredths as in the CAS
                        ' layout, but with width 8.
                        fiyatyaz = sayiuzunlukkontrol(FormatNumber(dr("FIYAT" & sFiyatTipi & ""), 2).Replace(".", "").Replace(",", ""), 8, "0")
                        ' Fields: counter, the same title twice, price, fixed zero fields, the
                        ' barcode with a leading "0", more zero fields, and a trailing tab.
                        sw.WriteLine(barkodtuzenle + vbTab + sTitle + vbTab + sTitle + vbTab & fiyatyaz & vbTab & "  0" & vbTab & "   0" & vbTab & "0" + Trim(dr.Item("sBarkod")) & vbTab & "00" & vbTab & "  0" & vbTab)
                    End If
                End If
            End If
            sira = sira + 1
            Progress.Progress(sira, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) & dr("sKodu").ToString & vbTab & KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) & dr("sAciklama").ToString)
        Next
        Finally
        sw.Close()

        Progress.HideProgress()
        End Try
    End Sub
    ''' <summary>
    ''' Produces the Ishida layout; with bToledo set, each line also ends with a space and the
    ''' barcode.
    ''' </summary>
    Private Sub dosyaolusturishida(ByVal spath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, Optional ByVal bToledo As Boolean = False)
        Dim sayifaz As String = ""
        Dim sTitle As String = ""
        Dim fyt As String = ""
        Dim dr As DataRow
        Dim fiyatyaz As Object
        Dim sira As Integer

        Dim plu1 = ":"

        If spath = "\\tsclient\C" Or spath = "\\tsclient\D" Or spath = "\\tsclient\E" Or spath = "\\tsclient\F" Then
            plu1 = ""
        End If
        Dim sDosyaYolu As String = yol(spath & plu1 & sFile)
        Dim file As New IO.FileInfo(sDosyaYolu)
        If file.Exists Then
            file.Delete()
        Else
        End If
        Dim sw As IO.StreamWriter = IO.File.AppendText(sDosyaYolu)
        Try

        sayi = 0
        ' The DevExpress wait form is shown next to the progress bar and closed in Finally.
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
        Progress.ShowProgress(Me.dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        sira = 0
        For Each dr In Me.dataset1.Tables(0).Rows
            If dr("FIYAT1") > 0 And dr("FIYAT1") < 1000000000 Then
                If IsNumeric(dr.Item("sBarkod")) Then

                    Dim barkod As String = Trim(dr.Item("sBarkod"))
                    Dim botesitime As Integer
                    If IsDBNull(dr.Item("sBarkod")) Then
                        botesitime = 0
                    Else
                        botesitime = barkod.Length
                    End If

                    If sFiyatTipi <> 1 Then
                        If dr("lFiyat") = 0 Then
                            fyt = dr("FIYAT1")
                        Else
                            fyt = dr("lFiyat")
                        End If
                    Else
                        fyt = dr("FIYAT1")
                    End If

                    If botesitime = 5 Then


                        If Len(Trim(dr.Item("sBarkod"))) = 5 Then
                            ' The prefix is "028" for unit "ADT" and sGramaj otherwise; then come
                            ' the barcode and six zeros, so "ADT" with barcode 12345 gives
                            ' "02812345000000".
                            If Trim(dr.Item("sBirimCinsi1")) = "ADT" Then
                                sayifaz = "028"
                            Else
                                sayifaz = sGramaj
                            End If

                            sayifaz = sayifaz & Trim(dr.Item("sBarkod"))
                            sayifaz = sayifaz & "000000"
                        End If
                        ' Without a colour the whole description is used. With a colour the
                        ' description is cut to 10 characters and joined to at most 10 colour
                        ' characters by a backslash, plus up to 3 size characters when sBeden is
                        ' set. For example, "DOMATES SALKIM" with colour "KIRMIZI" becomes "
                        ' DOMATES SA\KIRMIZI", 19 characters.
                        sTitle = " " + UCase(Trim(dr("sAciklama").ToString))
                        If Trim(dr("sRenkAdi").ToString) <> "" And Trim(dr.Item("sBeden")) = "" Then
                            sTitle = " " + UCase(Microsoft.VisualBasic.Left(Trim(dr("sAciklama").ToString), 10)) + "\" + Microsoft.VisualBasic.Left(Trim(dr.Item("sRenkAdi")), 10)
                        ElseIf Trim(dr("sRenkAdi").ToString) <> "" And Trim(dr.Item("sBeden")) <> "" Then
                            sTitle = " " + UCase(Microsoft.VisualBasic.Left(Trim(dr("sAciklama").ToString), 10)) + "\" + Microsoft.VisualBasic.Left(Trim(dr.Item("sRenkAdi")), 10) + "\" + Microsoft.VisualBasic.Left(Trim(dr.Item("sBeden")), 3)
                        End If

                        sTitle = sTitle.Replace("İ", "I")
                        sTitle = sTitle.Replace("Ş", "S")
                        sTitle = sTitle.Replace("Ç", "C")
                        sTitle = sTitle.Replace("Ğ", "G")
                        sTitle = sTitle.Replace("Ü", "U")
                        sTitle = sTitle.Replace("Ö", "O")

                        Dim gorsel As Integer
                        Dim uzunluk As Integer
                        gorsel = 25
                        uzunluk = Len(sTitle)


                        ' The same trailing-space padding as the other layouts, to width 25: the
                        ' 19-character example above gains 6 spaces.
                        If Len(sTitle) < 25 Then
                            Dim yaz As Integer
                            yaz = gorsel - uzunluk
                            For i As Integer = 1 To yaz
                                sTitle = sTitle.Insert(uzunluk, " ")
                            Next
                        Else
                            sTitle = Microsoft.VisualBasic.Left(sTitle, 25)
                        End If
                        ' Price in hundredths with width 8, taken from fyt, so the
                        ' sFiyatTipi/lFiyat choice applies here, unlike in the Olivetti layout.
                        fiyatyaz = sayiuzunlukkontrol(FormatNumber(fyt, 2).Replace(".", "").Replace(",", ""), 8, "0")

                        ' The line is the prefix and barcode code, a space, the 25-character title
                        ' and the price.
                        If bToledo = False Then
                            sw.WriteLine(sayifaz & " " & sTitle & fiyatyaz)
                        Else
                            If bToledo = True Then
                                sw.WriteLine(sayifaz & " " & sTitle & fiyatyaz & " " & barkod)
                            End If
                        End If

                        ' Here sayi rises only after a line has been written, so it ends equal to
                        ' the number of lines in the file.
                        sayi = sayi + 1
                    End If

                End If
            End If
            sira = sira + 1
            Progress.Progress(sira, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) & dr("sKodu").ToString & vbTab & KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) & dr("sAciklama").ToString)
        Next
        Finally
        sw.Close()

        Progress.HideProgress()
        DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
        End Try


    End Sub
End Class
