' Three routines turn the rows of dataset1.Tables(0) into product files for scale and
' cash-register devices, each in a different layout. Each one deletes its old output file, opens a
' fresh one with File.AppendText, and walks every row. It writes a line only for rows whose FIYAT1
' is in range and whose sBarkod is numeric. All three reset and reuse the shared counter sayi as a
' running line number. The ESCORT routine also rebuilds ds_Inter.Tables(0) with one row per
' written product, and then calls dosyaolusturESCORT_IDX twice, but only when the default URUN.DAT
' name is used.
Imports System.Data.SqlClient
Imports System.IO.Ports
Imports System.IO
Partial Public Class AppYazarKasa

    ''' <summary>
    ''' Writes one fixed-layout product line per eligible row into posgenel\DATA\&lt;urunfile&gt;.
    ''' BARKOD.IDX and PLUNO.IDX are recreated empty, and this method writes nothing to them. For
    ''' URUN.DAT, dosyaolusturESCORT_IDX is then called with 0 and 1 after all three writers are
    ''' closed.
    ''' </summary>
    Private Sub dosyaolusturESCORT(ByVal sPath As String, ByVal sFile As String, ByVal sFiyatTipi As Integer, ByVal sGramaj As String, Optional ByVal urunfile As String = "URUN.DAT")
        Dim cmbKategorigoge As New ComboBox
        Dim sPLU As String = ""
        Dim sPLUUzunluk As Integer 'sbarkod uzunluk
        Dim sAciklama As String = ""

        Dim sFiyat As Object
        Dim sKdvOran As String
        Dim sCinsi As Object

        Dim sqlcon As OleDb.OleDbConnection
        Dim sqlcom As OleDb.OleDbCommand
        Dim sTempFile1, sTempFile2, sTempFile3 As String
        Dim row As DataRow
        Dim sStokKodu As String

        Dim fi1, fi2, fi3 As FileInfo
        Dim sPath2 As String
        Dim cinsi As Object
        Dim sFiyat2 As Object

        Dim sIsPiece As Object
        Dim sSayac As String = ""
        Dim swfileurun, swFileBarkod, swfileplu As StreamWriter 'dosya stream i

        sPath2 = ":"
        ' Drive-letter paths get a colon between sPath and sFile, for example "C" + ":" + "\X".
        ' The four \\tsclient shares are already full roots and get none.
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then sPath2 = ""
        sTempFile1 = yol("" & sPath & sPath2 & sFile & "\posgenel\DATA\" + urunfile + "")
        sTempFile2 = yol("" & sPath & sPath2 & sFile & "\posgenel\DATA\BARKOD.IDX")
        sTempFile3 = yol("" & sPath & sPath2 & sFile & "\posgenel\DATA\PLUNO.IDX")
        '-----------------Eski dosyaları sil----------------------
        fi1 = New FileInfo(sTempFile1)
        If fi1.Exists Then
            fi1.Delete()
        End If

        fi2 = New FileInfo(sTempFile2)
        If fi2.Exists Then
            fi2.Delete()
        End If

        fi3 = New FileInfo(sTempFile3)
        If fi3.Exists Then
            fi3.Delete()
        End If
        '------------------------------------------------
        swfileurun = File.AppendText(sTempFile1)
        swFileBarkod = File.AppendText(sTempFile2)
        swfileplu = File.AppendText(sTempFile3)

        ' sayi is a field shared with the other routines, so it must be reset here. It numbers the
        ' SATIR column of the ds_Inter rows.
        sayi = 0

        sqlcon = New System.Data.OleDb.OleDbConnection
        sqlcon.ConnectionString = connection
        sqlcom = New System.Data.OleDb.OleDbCommand
        sqlcom.CommandTimeout = 0
        sqlcom.Connection = sqlcon
        sqlcon.Open()

        ' ds_Inter is rebuilt from scratch so it matches exactly the lines written to the product
        ' file in this run.
        ds_Inter.Tables(0).Clear()


        DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
        Try
        Dim iSayac As Integer = 0
        For Each row In dataset1.Tables(0).Rows
            ' Rows priced at zero or below, or at 1,000,000,000 or more, are skipped entirely and
            ' get no line and no ds_Inter row.
            If row("FIYAT1") > 0 And row("FIYAT1") < 1000000000 Then
                If IsNumeric(row("sBarkod")) Then
                    sStokKodu = Trim(row("sBarkod"))
                    If IsDBNull(row("sBarkod")) Then
                        sPLUUzunluk = 0
                    Else
                        sPLUUzunluk = sStokKodu.Length
                    End If


                    ' This changes the source row in dataset1 itself, so unit "P" items also read
                    ' FIYAT1 as 0 further down, and in any later use of the dataset.
                    If row("sBirimCinsi1") = "P" Then row("FIYAT1") = 0 '' adetle satilan urunleri sifirliyoruz
                    ' When the price type is anything other than 1, lFiyat wins unless it is 0, in
                    ' which case FIYAT1 is used. Price type 1 always uses FIYAT1.
                    If sFiyatTipi <> 1 Then
                        If row("lFiyat") = 0 Then
                            sFiyat = row("FIYAT1")
                        Else
                            sFiyat = row("lFiyat")
                        End If
                    Else
                        sFiyat = row("FIYAT1")

                    End If

                    ' Codes shorter than 5 characters produce no output at all.
                    If sPLUUzunluk >= 5 Then


                        If Len(sStokKodu) = 13 Then
                            sPLU = sStokKodu
                            sPLU = degeruzunlukkontrol(sPLU, 20)
                            sIsPiece = "H" ''HAM TIPLI
                        ElseIf Len(sStokKodu) = 8 Then
                            sPLU = sStokKodu
                            sPLU = degeruzunlukkontrol(sPLU, 20)
                            sIsPiece = "H" ''HAM TIPLI
                        ElseIf Len(Trim(sStokKodu)) = 5 Then
                            If Trim(row("sBirimCinsi1")) = "ADT" Then
                                sPLU = "28"
                            Else
                                sPLU = sGramaj
                            End If
                            sPLU = sPLU & sStokKodu


                            sPLU = degeruzunlukkontrol(sPLU, 20)
                            sIsPiece = "E"

                        ElseIf Len(sStokKodu) > 14 Then ''14 üstüne gerek yok
                            sPLU = sStokKodu
                            sPLU = Strings.Left(sPLU, 13)
                            sPLU = degeruzunlukkontrol(sPLU, 20)
                            sIsPiece = "H"


                        ElseIf Len(sStokKodu) = 6 Then
                            ' Converting through CInt drops leading zeros, so "001234" becomes
                            ' "1234" before it is stored as the PLU.
                            sStokKodu = CInt(sStokKodu)
                            sPLU = sStokKodu
                            sPLU = degeruzunlukkontrol(sPLU, 20)
                            sIsPiece = "H" ''HAM TIPLI

                        Else
                            sPLU = sStokKodu
                            sPLU = degeruzunlukkontrol(sPLU, 20)
                            sIsPiece = "H"

                        End If


                        sAciklama = " " & UCase(Trim(row("sAciklama").ToString))


                        sCinsi = UCase(row("sBirimCinsi1"))


                        ' An empty unit falls back to "ADET" before it is sized to 4 characters
                        ' for the fixed-width record.
                        If sCinsi = "" Then sCinsi = "ADET"

                        sCinsi = degeruzunlukkontrol(sCinsi, 4)
                        If sCinsi = "P" Then sIsPiece = "P" '' adetle satilan urunleri sifirliyoruz

                        sKdvOran = ""

                        ' Only the first two characters of sKdvTipi are used, with any dot
                        ' removed. For example, "8.00" gives "8." and then "8", and "18.00" gives
                        ' "18". The result is then passed to sayiuzunlukkontrol with width 2 and
                        ' fill "0".
                        sKdvOran = sKdvOran & sayiuzunlukkontrol(Replace(Strings.Left(row("sKdvTipi"), 2), ".", ""), 2, "0") ''KDV oranını içeriyor

                        ' The PLU field is the last six characters of nStokID. For example,
                        ' 1234567 gives "234567", which is then passed to sayiuzunlukkontrol with
                        ' width 6 and fill "0".
                        cinsi = UCase(Strings.Right(row("nStokID"), 6)) ''BAKİYE PLU
                        cinsi = sayiuzunlukkontrol(cinsi, 6, "0")

                        ' The price is written as digits only, with two decimals and no
                        ' separators. For example, 1234.5 formats as "1,234.50" or "1.234,50"
                        ' depending on culture, and both give "123450". That value is then sized
                        ' to 9 with "0".
                        sFiyat2 = sayiuzunlukkontrol(FormatNumber(sFiyat, 2).Replace(".", "").Replace(",", ""), 9, "0")
                        sPLU = degeruzunlukkontrol(Trim(sPLU), 20)
                        sAciklama = degeruzunlukkontrol(Trim(sAciklama), 20)
                        sayi += 1
                        sSayac = sayiuzunlukkontrol(sayi, 6, "0")
                        ' This checks the trimmed raw unit rather than the sized sCinsi, so a row
                        ' whose unit is exactly "P" always ends up flagged "P".
                        If Trim(row("sBirimCinsi1").ToString) = "P" Then sIsPiece = "P" ''adetli satılanlar kg yazıyorlar. Bu yüzden bu kontrolu ekliyoruz

                        'BARKOD ESCORT

                        swfileurun.WriteLine(1 & cinsi & sPLU & sAciklama & sFiyat2 & sKdvOran & sCinsi & sIsPiece & "000000")

                        cmbKategorigoge.Items.Add(cinsi)
                        ' Each ds_Inter row pairs the barcode with its PLU and the line's sequence
                        ' number, in the same order as the product file.
                        Dim yenilist As DataRow = Me.ds_Inter.Tables(0).NewRow
                        yenilist.Item("BARKOD") = sPLU
                        yenilist.Item("PLU") = cinsi
                        yenilist.Item("SATIR") = sSayac
                        Me.ds_Inter.Tables(0).Rows.Add(yenilist)
                        yenilist = Nothing

                        If urunfile = "URUN.DAT" Then

                        End If

                    End If
                Else

                End If

            End If
            iSayac = iSayac + 1
        Next row


        ' The writers are closed before the IDX calls as well as in Finally, so the three files
        ' are already closed when dosyaolusturESCORT_IDX runs.
        sqlcon.Close()
        swfileurun.Close()
        swFileBarkod.Close()
        swfileplu.Close()
        If urunfile = "URUN.DAT" Then
            dosyaolusturESCORT_IDX(0, sPath, sFile)
            dosyaolusturESCORT_IDX(1, sPath, sFile)

        End If


        Finally
            ' Runs even if a row throws, so the connection, the files and the splash form are
            ' always released.
            sqlcon.Close()
            swfileurun.Close()
            swFileBarkod.Close()
            swfileplu.Close()
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one tab-separated scale line for each row whose sBarkod is a numeric 5-character
    ''' code. The first field is either a running counter or, when bBarkodlu is True, the last four
    ''' digits of the barcode.
    ''' </summary>
    Private Sub dosyaolusturCASLP1(ByVal spath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, ByVal bBarkodlu As Boolean)
        Dim sPLUUzunluk As Integer 'sbarkod uzunluk
        Dim sBarkod As String = ""
        Dim sAciklama As String = ""
        Dim sFiyat As Object
        Dim sStokKodu As String
        Dim fi1 As FileInfo
        Dim row As DataRow
        Dim sHerne As String = ""
        Dim path As String = ":"
        ' Same path rule as the ESCORT routine: no colon for the \\tsclient shares.
        If spath = "\\tsclient\C" Or spath = "\\tsclient\D" Or spath = "\\tsclient\E" Or spath = "\\tsclient\F" Then
            path = ""
        End If

        '-----------------Eski dosyaları sil----------------------
        Dim sTempFile1 As String = yol(spath & path & sFile)
        fi1 = New FileInfo(sTempFile1)
        If fi1.Exists Then
            fi1.Delete()
        Else

        End If

        '------------------------------------------------
        Dim swfileTerazi As StreamWriter
        swfileTerazi = File.AppendText(sTempFile1)
        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Try
        Dim iSayac As Integer = 0
        For Each row In dataset1.Tables(0).Rows
            ' Unlike the other two routines, a FIYAT1 of 0 is accepted here, because the lower
            ' bound is -1.
            If row("FIYAT1") > -1 And row("FIYAT1") < 1000000000 Then
                If IsNumeric(row("sBarkod")) Then
                    ' sayi counts only rows that pass both filters, so the counter has no gaps
                    ' even when rows are skipped.
                    sayi += 1
                    sHerne = degeruzunlukkontrol(sayi, 4) '2haneyefistir 4 haneye cıkardık
                    sStokKodu = Trim(row("sBarkod"))

                    If IsDBNull(row("sBarkod")) Then
                        sPLUUzunluk = 0
                    Else
                        sPLUUzunluk = sStokKodu.Length
                    End If

                    ' sFiyatTipi is a String here and is compared to 1 numerically. "1" selects
                    ' FIYAT1; otherwise lFiyat is used unless it is 0.
                    If sFiyatTipi <> 1 Then
                        If row("lFiyat") = 0 Then
                            sFiyat = row("FIYAT1")
                        Else
                            sFiyat = row("lFiyat")
                        End If
                    Else
                        sFiyat = row("FIYAT1")
                    End If

                    If sPLUUzunluk = 5 Then
                        If Len(Trim(row("sBarkod"))) = 5 Then ' CASLP
                            If Trim(row("sBirimCinsi1")) = "ADT" Then
                                sBarkod = "28"
                            Else
                                sBarkod = sGramaj
                            End If
                            sBarkod = sBarkod + row("sBarkod")
                            sBarkod = sBarkod & "000000"

                        End If
                        ' The description combines sAciklama and sRenkAdi. After upper-casing, the
                        ' listed Turkish capitals are mapped to ASCII letters.
                        sAciklama = "" & UCase(Trim(row("sAciklama").ToString) & " " & Trim(row("sRenkAdi").ToString))
                        sAciklama = sAciklama.Replace("İ", "I")
                        sAciklama = sAciklama.Replace("Ş", "S")
                        sAciklama = sAciklama.Replace("Ç", "C")
                        sAciklama = sAciklama.Replace("Ğ", "G")
                        sAciklama = sAciklama.Replace("Ü", "U")
                        sAciklama = sAciklama.Replace("Ö", "O")
                        Dim sBoslukMax As Integer = 28
                        Dim sBoslukMevcut As Integer
                        sBoslukMevcut = Len(sAciklama)
                        ' Pads or cuts the description to exactly 28 characters. Each space is
                        ' inserted at the original end, so the text stays left-aligned. For
                        ' example, "ELMA" gets 24 trailing spaces.
                        If Len(sAciklama) < 28 Then
                            Dim bosluk1, bosluk2 As Integer
                            bosluk1 = sBoslukMax - sBoslukMevcut
                            For bosluk2 = 1 To bosluk1

                                sAciklama = sAciklama.Insert(sBoslukMevcut, " ")
                            Next bosluk2
                        Else
                            sAciklama = Strings.Left(sAciklama, 28)
                        End If
                        ' Two-decimal price with separators removed, so 7.5 becomes "750". It is
                        ' then passed to degeruzunlukkontrol with 8, not to the zero-filling
                        ' sayiuzunlukkontrol that the other routines use.
                        sFiyat = degeruzunlukkontrol(FormatNumber(sFiyat, 2).Replace(".", "").Replace(",", ""), 8)
                        If bBarkodlu = False Then
                            ' Fields: number, description twice, price, fixed "0  " and "0   ",
                            ' the barcode with a leading "0", sGramaj, and "0  ", followed by a
                            ' trailing tab.
                            swfileTerazi.WriteLine("" & sHerne & vbTab & sAciklama & vbTab & sAciklama & vbTab & sFiyat & vbTab & "0  " & vbTab & "0   " & vbTab & "0" & Trim(row("sBarkod")) & vbTab & sGramaj & vbTab & "0" & "  " & vbTab)
                        ElseIf bBarkodlu = True Then
                            ' The line number comes from the barcode instead of the counter. For
                            ' example, "12345" gives "2345".
                            swfileTerazi.WriteLine("" & Microsoft.VisualBasic.Right(Trim(row("sBarkod")), 4) & vbTab & sAciklama & vbTab & sAciklama & vbTab & sFiyat & vbTab & "0  " & vbTab & "0   " & vbTab & "0" & Trim(row("sBarkod")) & vbTab & sGramaj & vbTab & "0" & "  " & vbTab)
                        End If
                    End If
                Else

                End If
            Else

            End If
            ' iSayac counts every row, including skipped ones, so the progress bar reaches
            ' Rows.Count.
            iSayac = iSayac + 1
            Progress.Progress(iSayac, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) & row("sKodu").ToString & vbTab & KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) & row("sAciklama").ToString)

        Next
        Finally
        swfileTerazi.Close()
        Progress.HideProgress()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same tab-separated 28-character layout as the CAS routine for numeric 5-character
    ''' barcodes. Its line numbers come from sayiuzunlukkontrol, and its price column is chosen by
    ''' sFiyatTipi.
    ''' </summary>
    Private Sub dosyaolusturDibal(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim sPLUUzunluk As Integer 'sbarkod uzunluk
        Dim sBarkod As String = ""
        Dim sAciklama As String = ""
        Dim sFiyat As Object
        Dim sSayac As String = ""

        Dim sStokKodu As String
        Dim fi1 As FileInfo
        Dim row As DataRow

        '-----------------Eski dosyaları sil----------------------
        Dim sTempFile1 As String = yol(path & ":" & sFile)
        fi1 = New FileInfo(sTempFile1)
        If fi1.Exists Then
            fi1.Delete()
        Else

        End If

        '------------------------------------------------
        Dim swfileTerazi As StreamWriter
        swfileTerazi = File.AppendText(sTempFile1)
        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Try
        Dim iSayac As Integer = 0
        For Each row In dataset1.Tables(0).Rows
            ' Rows with a FIYAT1 of 0 or less, or of 1,000,000,000 or more, are left out.
            If row("FIYAT1") > 0 And row("FIYAT1") < 1000000000 Then
                If IsNumeric(row("sBarkod")) Then
                    sayi += 1
                    ' Four-digit line number filled with "0" by sayiuzunlukkontrol, counting only
                    ' the rows written.
                    sSayac = sayiuzunlukkontrol(sayi, 4, "0") '4 Haneye gore kontrol formati düzeltildi
                    sStokKodu = Trim(row("sBarkod"))
                    If IsDBNull(row("sBarkod")) Then
                        sPLUUzunluk = 0
                    Else
                        sPLUUzunluk = sStokKodu.Length
                    End If

                    If sFiyatTipi <> 1 Then
                        If row("lFiyat") = 0 Then
                            sFiyat = row("FIYAT1")
                        Else
                            sFiyat = row("lFiyat")
                        End If
                    Else
                        sFiyat = row("FIYAT1")

                    End If

                    If sPLUUzunluk = 5 Then

                        If Len(Trim(row("sBarkod"))) = 5 Then
                            sBarkod = sGramaj
                            sBarkod = sBarkod + row("sBarkod")
                            sBarkod = sBarkod & "000000"

                        End If
                        sAciklama = ""
                        ' Unlike the CAS routine, the fields are joined with + without Trim or
                        ' ToString, so surrounding spaces in the data are kept before padding.
                        sAciklama = sAciklama + UCase(row("sAciklama") + " " + row("sRenkAdi"))
                        sAciklama = sAciklama.Replace("İ", "I")
                        sAciklama = sAciklama.Replace("Ş", "S")
                        sAciklama = sAciklama.Replace("Ç", "C")
                        sAciklama = sAciklama.Replace("Ğ", "G")
                        sAciklama = sAciklama.Replace("Ü", "U")
                        sAciklama = sAciklama.Replace("Ö", "O")
                        Dim sBoslukMax As Integer = 28
                        Dim sBoslukMevcut As Integer
                        sBoslukMevcut = Len(sAciklama)
                        If Len(sAciklama) < 28 Then
                            Dim bosluk1, bosluk2 As Integer
                            bosluk1 = sBoslukMax - sBoslukMevcut
                            For bosluk2 = 1 To bosluk1

                                sAciklama = sAciklama.Insert(sBoslukMevcut, " ")
                            Next bosluk2
                        Else
                            sAciklama = Strings.Left(sAciklama, 28)
                        End If

                        ' The written price is read from the column named "FIYAT" plus sFiyatTipi.
                        ' For example, "2" reads FIYAT2, formatted as digits only and sized to 8
                        ' with "0".
                        sFiyat = sayiuzunlukkontrol(FormatNumber(row("FIYAT" & sFiyatTipi & ""), 2).Replace(".", "").Replace(",", ""), 8, "0")

                        ' The first field is the zero-filled counter. The remaining fields match
                        ' the CAS layout.
                        swfileTerazi.WriteLine("" & sSayac & vbTab & sAciklama & vbTab & sAciklama & vbTab & sFiyat & vbTab & "0  " & vbTab & "0   " & vbTab & "0" & Trim(row("sBarkod")) & vbTab & sGramaj & vbTab & "0" & "  " & vbTab)

                    End If
                Else

                End If
            Else

            End If

            iSayac = iSayac + 1
            ' Progress text shows each row's sKodu and sAciklama with labels translated by
            ' KeyCode.Sorgu_sDil.
            Progress.Progress(iSayac, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) & row("sKodu").ToString & vbTab & KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) & row("sAciklama").ToString)

        Next
        Finally
        ' Closing in Finally releases the file and hides the progress window even if a row throws.
        swfileTerazi.Close()
        Progress.HideProgress()
        End Try
    End Sub
End Class
