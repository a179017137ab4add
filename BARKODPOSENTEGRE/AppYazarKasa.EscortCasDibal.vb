' Writes product lists from the rows of dataset1.Tables(0) into text files for scale or register
' devices, in three layouts: a fixed-width ESCORT product file and two tab-separated scale files
' (CAS LP1 and Dibal). Each routine deletes any existing target file, opens a new one with
' File.AppendText, filters rows by a price range and a numeric barcode, formats each field to a
' set width, and writes one line per accepted row. All three reset the shared class counter sayi
' and use it to number the accepted rows. The ESCORT routine also fills ds_Inter.Tables(0) with
' barcode, PLU and row-number triples and then calls dosyaolusturESCORT_IDX twice, with 0 and then
' 1, once its own writers are closed. Progress is shown with a splash form for ESCORT and with the
' Progress helper for the scale files.
Imports System.Data.OleDb
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports System.Management
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Printing


Partial Public Class AppYazarKasa

    ''' <summary>
    ''' sPath is a drive or share root and sFile the folder under it; files are written below
    ''' posgenel\DATA. sFiyatTipi 1 always uses FIYAT1, and any other value prefers lFiyat unless it
    ''' is zero. urunfile chooses the product file name, and the IDX passes at the end run only for
    ''' the default "URUN.DAT".
    ''' </summary>
    Private Sub dosyaolusturESCORT(ByVal sPath As String, ByVal sFile As String, ByVal sFiyatTipi As Integer, ByVal sGramaj As String, Optional ByVal urunfile As String = "URUN.DAT")
        Dim urunler As New ComboBox
        Dim sayivar As String = ""
        Dim kdvsrc As String
        Dim barcode As String
        Dim fiyat
        Dim fiyatsrc
        Dim srcfiyat
        Dim pluno
        Dim ikinokta As String = ":"
        Dim barkodsayisi As Integer

        Dim aciklamasrc As String
        Dim irow As DataRow
        Dim yenisatir As DataRow
        ' The \\tsclient\X roots are remote-desktop shares that take no drive colon, so "C" plus
        ' ":" gives "C:" while "\\tsclient\C" is used as it is.
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            ikinokta = ""
        End If
        Dim path As String = ("" & sPath & ikinokta & sFile & "\posgenel\DATA\" & urunfile & "")
        Dim fnameurunidx As String
        fnameurunidx = ("" & sPath & ikinokta & sFile & "\POSGENEL\DATA\BARKOD.IDX")
        Dim fnamepluidx As String
        fnamepluidx = ("" & sPath & ikinokta & sFile & "\POSGENEL\DATA\PLUNO.IDX")
        Dim myfile As New System.IO.FileInfo(path)
        ' The three targets are deleted first because AppendText would otherwise add to old
        ' content.
        If myfile.Exists Then
            myfile.Delete()
        End If
        Dim myfile3 As New System.IO.FileInfo(fnameurunidx)
        If myfile3.Exists Then
            myfile3.Delete()
        End If
        Dim myfile4 As New System.IO.FileInfo(fnamepluidx)
        If myfile4.Exists Then
            myfile4.Delete()
        End If
        Dim objWriterURUN As System.IO.StreamWriter
        Dim objWriterBarkod As System.IO.StreamWriter
        Dim objWriterPluno As System.IO.StreamWriter
        Dim srcplunoverisi
        objWriterURUN = System.IO.File.AppendText(path)
        objWriterBarkod = System.IO.File.AppendText(fnameurunidx)
        objWriterPluno = System.IO.File.AppendText(fnamepluidx)

        ' sayi is a class-level counter, reset here so the SATIR numbers in ds_Inter start at
        ' 000001.
        sayi = 0
        Dim ocmd As OleDbCommand
        Dim connexcel As OleDbConnection
        connexcel = New OleDbConnection
        connexcel.ConnectionString = connection
        ocmd = New OleDbCommand
        ocmd.CommandTimeout = 0
        ocmd.Connection = connexcel

        connexcel.Open()
        ' ds_Inter.Tables(0) is cleared so it holds only the rows of this run.
        ds_Inter.Tables(0).Clear()
        Dim srcbarkod As String
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
        Try
        Dim Progress As Integer = 0
        For Each irow In dataset1.Tables(0).Rows
            ' Only prices strictly between 0 and 1,000,000,000 pass, so zero-priced rows are
            ' skipped here; the CAS LP1 routine accepts zero.
            If irow("FIYAT1") > 0 And irow("FIYAT1") < 1000000000 Then
                If IsNumeric(irow("sBarkod")) Then
                    barcode = Trim(irow("sBarkod"))
                    If IsDBNull(irow("sBarkod")) Then
                        barkodsayisi = 0
                    Else
                        barkodsayisi = barcode.Length
                    End If
                    ' This writes 0 into the source row of dataset1 itself, so with sFiyatTipi 1 a
                    ' "P" unit item is exported at price zero.
                    If irow("sBirimCinsi1") = "P" Then
                        irow("FIYAT1") = 0
                    End If

                    If Not sFiyatTipi = 1 Then
                        If irow("lFiyat") = 0 Then
                            fiyatsrc = irow("FIYAT1")
                        Else
                            fiyatsrc = irow("lFiyat")
                        End If
                    Else
                        fiyatsrc = irow("FIYAT1")
                    End If
                    ' Barcodes shorter than 5 characters are skipped. Lengths 13 and 8 are used
                    ' unchanged; length 5 gets a prefix and flag "E"; longer than 14 is cut to 13;
                    ' length 6 goes through CInt; every other length is used unchanged. All cases
                    ' except length 5 are flagged "H".
                    If barkodsayisi >= 5 Then
                        If Len(barcode) = 13 Then
                            srcbarkod = barcode
                            srcbarkod = degeruzunlukkontrol(srcbarkod, 20)
                            srcplunoverisi = "H"
                        ElseIf Len(barcode) = 8 Then
                            srcbarkod = barcode
                            srcbarkod = degeruzunlukkontrol(srcbarkod, 20)
                            srcplunoverisi = "H"
                        ElseIf Len(Trim(barcode)) = 5 Then
                            ' Example: barcode "12345" with unit "ADT" becomes "2812345"; with any
                            ' other unit sGramaj comes first, so sGramaj "27" gives "2712345".
                            If Trim(irow("sBirimCinsi1")) = "ADT" Then
                                srcbarkod = "28"
                            Else
                                srcbarkod = sGramaj
                            End If
                            srcbarkod = srcbarkod & barcode
                            srcbarkod = degeruzunlukkontrol(srcbarkod, 20)
                            srcplunoverisi = "E"
                        ElseIf Len(barcode) > 14 Then
                            srcbarkod = barcode
                            srcbarkod = Left(srcbarkod, 13)
                            srcbarkod = degeruzunlukkontrol(srcbarkod, 20)
                            srcplunoverisi = "H"
                        ElseIf Len(barcode) = 6 Then
                            ' CInt drops leading zeros, so "012345" becomes "12345".
                            barcode = CInt(barcode)
                            srcbarkod = barcode
                            srcbarkod = degeruzunlukkontrol(srcbarkod, 20)
                            srcplunoverisi = "H"
                        Else
                            srcbarkod = barcode
                            srcbarkod = degeruzunlukkontrol(srcbarkod, 20)
                            srcplunoverisi = "H"
                        End If
                        aciklamasrc = ""
                        ' The leading space added here is removed again by the Trim before the
                        ' 20-character fit below.
                        aciklamasrc = " " & UCase(Trim(irow("sAciklama").ToString))
                        ' fiyat holds the upper-cased unit code here, not a price; an empty unit
                        ' becomes "ADET" before being fitted to 4 characters.
                        fiyat = UCase(irow("sBirimCinsi1"))
                        If fiyat = "" Then
                            fiyat = "ADET"
                        End If
                        fiyat = degeruzunlukkontrol(fiyat, 4)
                        If fiyat = "P" Then
                            srcplunoverisi = "P"
                        End If
                        kdvsrc = ""
                        ' Example: sKdvTipi "8.00" gives "8." from Left, then "8" once the dot is
                        ' removed, and is then brought to 2 characters with "0" as filler; "18"
                        ' stays "18".
                        kdvsrc = kdvsrc & sayiuzunlukkontrol(Replace(Left(irow("sKdvTipi"), 2), ".", ""), 2, "0")
                        ' Takes the last 6 characters of the stock ID, so stock ID 1234567 gives
                        ' "234567"; shorter IDs are filled to 6 with "0".
                        pluno = UCase(Right(irow("nStokID"), 6))
                        pluno = sayiuzunlukkontrol(pluno, 6, "0")
                        ' Both separators are removed, so the result does not depend on culture:
                        ' 1234.5 formats as "1,234.50" or "1.234,50" and both give "123450", which
                        ' is then brought to 9 characters with "0" as filler.
                        srcfiyat = sayiuzunlukkontrol(FormatNumber(fiyatsrc, 2).Replace(".", "").Replace(",", ""), 9, "0")
                        srcbarkod = degeruzunlukkontrol(Trim(srcbarkod), 20)
                        aciklamasrc = degeruzunlukkontrol(Trim(aciklamasrc), 20)
                        sayi = sayi + 1
                        sayivar = sayiuzunlukkontrol(sayi, 6, "0")
                        ' Checks the trimmed raw unit again, so a "P" unit with surrounding spaces
                        ' still sets the "P" flag.
                        If CStr(Trim(irow("sBirimCinsi1").ToString)) = "P" Then
                            srcplunoverisi = "P"
                        End If
                        ' Record layout: "1", PLU (6), barcode (20), description (20), price (9),
                        ' VAT (2), unit (4), one flag character from H, E or P, then "000000".
                        objWriterURUN.WriteLine("1" & pluno & srcbarkod & aciklamasrc & srcfiyat & kdvsrc & fiyat & srcplunoverisi & "000000")
                        urunler.Items.Add(pluno)

                        ' Each written record is mirrored in ds_Inter with the same barcode and
                        ' PLU and the running line number, which keeps the table in step with the
                        ' product file.
                        yenisatir = ds_Inter.Tables(0).NewRow()
                        yenisatir("BARKOD") = srcbarkod
                        yenisatir("PLU") = pluno
                        yenisatir("SATIR") = sayivar
                        ds_Inter.Tables(0).Rows.Add(yenisatir)
                        yenisatir = Nothing
                        If urunfile = "URUN.DAT" Then
                        End If
                    End If
                End If
            Else
            End If
            Progress += 1
        Next
        connexcel.Close()

        ' The writers are closed before the IDX passes run, so none of the three files is still
        ' held open by this method when those passes start.
        objWriterURUN.Close()
        objWriterBarkod.Close()
        objWriterPluno.Close()

        If urunfile = "URUN.DAT" Then

            dosyaolusturESCORT_IDX(0, sPath, sFile)
            dosyaolusturESCORT_IDX(1, sPath, sFile)
        End If
        Finally
            ' These repeat the closes for the exception path as well. Calling Close again on an
            ' already closed StreamWriter or OleDbConnection has no effect, so the double close on
            ' the normal path is harmless.
            connexcel.Close()
            objWriterURUN.Close()
            objWriterBarkod.Close()
            objWriterPluno.Close()
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one tab-separated line per accepted item to spath plus sFile, with the same tsclient
    ''' colon handling as ESCORT. Only items with a 5-character barcode are written. When bBarkodlu
    ''' is True, the first field is the last 4 digits of the barcode instead of the running number.
    ''' </summary>
    Private Sub dosyaolusturCASLP1(ByVal spath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, ByVal bBarkodlu As Boolean)
        Dim path As String
        Dim sayivar As String = ""
        Dim barcode As String
        Dim fiyatsrc
        Dim ikinokta As String = ":"
        Dim barkodsayisi As Integer

        Dim aciklamasrc As String
        Dim irow As DataRow
        If spath = "\\tsclient\C" Or spath = "\\tsclient\D" Or spath = "\\tsclient\E" Or spath = "\\tsclient\F" Then
            ikinokta = ""
        End If
        path = spath & ikinokta & sFile
        Dim myfile As New System.IO.FileInfo(path)
        If myfile.Exists Then
            myfile.Delete()
        Else
        End If
        Dim objWriterDAT As System.IO.StreamWriter

        objWriterDAT = System.IO.File.AppendText(path)
        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Try
        Dim p As Integer = 0
        For Each irow In dataset1.Tables(0).Rows
            ' Unlike ESCORT, a price of 0 passes here because the lower bound is -1.
            If irow("FIYAT1") > -1 And irow("FIYAT1") < 1000000000 Then
                If IsNumeric(irow("sBarkod")) Then
                    ' sayi counts only rows that pass both filters, so the numbering has no gaps
                    ' for skipped rows.
                    sayi = sayi + 1
                    sayivar = degeruzunlukkontrol(sayi, 4)
                    barcode = Trim(irow("sBarkod"))
                    If IsDBNull(irow("sBarkod")) Then
                        barkodsayisi = 0
                    Else
                        barkodsayisi = barcode.Length
                    End If
                    ' sFiyatTipi is a String here, and it is compared with the number 1 under late
                    ' binding, so "1" selects FIYAT1.
                    If Not sFiyatTipi = 1 Then
                        If irow("lFiyat") = 0 Then
                            fiyatsrc = irow("FIYAT1")
                        Else
                            fiyatsrc = irow("lFiyat")
                        End If
                    Else
                        fiyatsrc = irow("FIYAT1")
                    End If
                    If barkodsayisi = (5) Then
                        If Len(Trim(irow("sBarkod"))) = 5 Then
                            If Trim(irow("sBirimCinsi1")) = "ADT" Then
                                barcode = "28"
                            Else
                                barcode = sGramaj
                            End If
                            barcode = barcode + irow("sBarkod")
                            barcode = barcode & "000000"
                        End If
                        aciklamasrc = ""
                        ' The name is the description and the colour name joined by one space.
                        ' Turkish capitals are then mapped to ASCII. Under a Turkish culture UCase
                        ' turns "i" into "İ", which this step also turns into "I".
                        aciklamasrc = aciklamasrc & UCase(Trim(irow("sAciklama").ToString) & " " & Trim(irow("sRenkAdi").ToString))
                        aciklamasrc = (aciklamasrc.Replace("İ", "I"))
                        aciklamasrc = (aciklamasrc.Replace("Ş", "S"))
                        aciklamasrc = (aciklamasrc.Replace("Ç", "C"))
                        aciklamasrc = (aciklamasrc.Replace("Ğ", "G"))
                        aciklamasrc = (aciklamasrc.Replace("Ü", "U"))
                        aciklamasrc = (aciklamasrc.Replace("Ö", "O"))
                        Dim maxkarakter As Integer = 28
                        Dim aciklamauzunlugu As Integer
                        aciklamauzunlugu = Len(aciklamasrc)
                        ' Right-pads to exactly 28 characters: inserting at the original length
                        ' keeps adding spaces at the end, so "ELMA KIRMIZI" (12) gets 16 spaces.
                        ' Names of 28 or more characters are cut to 28.
                        If Len(aciklamasrc) < 28 Then
                            Dim topluboslukkadar As Integer
                            topluboslukkadar = maxkarakter - aciklamauzunlugu
                            For jklmn As Integer = 1 To topluboslukkadar Step 1
                                aciklamasrc = aciklamasrc.Insert(aciklamauzunlugu, " ")
                            Next
                        Else
                            aciklamasrc = Left(aciklamasrc, 28)
                        End If
                        ' The price keeps 2 decimals with the separators removed, so 7.5 gives
                        ' "750", which is then fitted to 8 characters.
                        Dim srcfiyat = degeruzunlukkontrol(FormatNumber(fiyatsrc, 2).Replace(".", "").Replace(",", ""), 8)
                        If bBarkodlu = False Then
                            ' Fields: number, name twice, price, "0" plus two spaces, "0" plus
                            ' three spaces, "0" plus the raw barcode, sGramaj, "0" plus two
                            ' spaces, and a trailing tab.
                            objWriterDAT.WriteLine(sayivar & "" & vbTab & "" & aciklamasrc & vbTab & "" & aciklamasrc & vbTab & "" & srcfiyat & vbTab & "0" & "  " & vbTab & "0" & "   " & vbTab & "0" & Trim(irow("sBarkod")) & vbTab & sGramaj & vbTab & "0" & "  " & vbTab)
                        ElseIf bBarkodlu = True Then
                            objWriterDAT.WriteLine(Right(Trim(irow("sBarkod")), 4) & vbTab & "" & aciklamasrc & vbTab & "" & aciklamasrc & vbTab & "" & srcfiyat & vbTab & "0" & "  " & vbTab & "0" & "   " & vbTab & "0" & Trim(irow("sBarkod")) & vbTab & sGramaj & vbTab & "0" & "  " & vbTab)
                        End If
                    End If
                End If
            Else
            End If
            p += 1
            ' Progress advances for every row, filtered or not, so it reaches the row count passed
            ' to ShowProgress; the labels are looked up through KeyCode.Sorgu_sDil.
            Progress.Progress(p, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) & irow("sKodu").ToString & "" & vbTab & KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) & "" & irow("sAciklama").ToString)
        Next
        Finally
        ' The file is closed and the progress window hidden even if a row throws part-way.
        objWriterDAT.Close()
        Progress.HideProgress()
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same tab-separated line layout as the CAS LP1 non-barcode case. The file name is
    ''' always path, ":" and sFile, with no tsclient handling, so path is expected to be a drive
    ''' letter.
    ''' </summary>
    Private Sub dosyaolusturDibal(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim path2 As String
        Dim sayivar As String = ""
        Dim barcode As String
        Dim fiyatsrc
        Dim barkodsayisi As Integer
        Dim irow As DataRow
        path2 = path & ":" & sFile
        Dim myfile As New System.IO.FileInfo(path2)
        If myfile.Exists Then
            myfile.Delete()
        Else
        End If
        Dim objWriterDAT As System.IO.StreamWriter

        objWriterDAT = System.IO.File.AppendText(path2)
        sayi = 0
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Try
        Dim p As Integer = 0
        For Each irow In dataset1.Tables(0).Rows
            ' Zero-priced rows are excluded here, as in ESCORT.
            If irow("FIYAT1") > 0 And irow("FIYAT1") < 1000000000 Then
                If IsNumeric(irow("sBarkod")) Then
                    sayi = sayi + 1
                    ' The line number is brought to 4 characters with "0" as filler, so the 12th
                    ' accepted item gets "0012".
                    sayivar = sayiuzunlukkontrol(sayi, 4, "0")
                    barcode = Trim(irow("sBarkod"))
                    If IsDBNull(irow("sBarkod")) Then
                        barkodsayisi = 0
                    Else
                        barkodsayisi = barcode.Length
                    End If
                    If Not sFiyatTipi = 1 Then
                        If irow("lFiyat") = 0 Then
                            fiyatsrc = irow("FIYAT1")
                        Else
                            fiyatsrc = irow("lFiyat")
                        End If
                    Else
                        fiyatsrc = irow("FIYAT1")
                    End If
                    If barkodsayisi = (5) Then
                        If Len(Trim(irow("sBarkod"))) = 5 Then
                            barcode = sGramaj
                            barcode = barcode + irow("sBarkod")
                            barcode = barcode & "000000"
                        End If
                        Dim aciklamasrc As String = ""
                        ' Joins the description and colour with "+", with no ToString on either
                        ' column.
                        aciklamasrc = aciklamasrc + UCase(irow("sAciklama") + " " + irow("sRenkAdi"))
                        aciklamasrc = (aciklamasrc.Replace("İ", "I"))
                        aciklamasrc = (aciklamasrc.Replace("Ş", "S"))
                        aciklamasrc = (aciklamasrc.Replace("Ç", "C"))
                        aciklamasrc = (aciklamasrc.Replace("Ğ", "G"))
                        aciklamasrc = (aciklamasrc.Replace("Ü", "U"))
                        aciklamasrc = (aciklamasrc.Replace("Ö", "O"))
                        Dim maxkarakter As Integer = 28
                        Dim aciklamauzunlugu As Integer
                        aciklamauzunlugu = Len(aciklamasrc)
                        If Len(aciklamasrc) < 28 Then
                            Dim topluboslukkadar As Integer
                            topluboslukkadar = maxkarakter - aciklamauzunlugu
                            For jklmn As Integer = 1 To topluboslukkadar Step 1
                                aciklamasrc = aciklamasrc.Insert(aciklamauzunlugu, " ")
                            Next
                        Else
                            aciklamasrc = Left(aciklamasrc, 28)
                        End If
                        ' The written price is read from column "FIYAT" followed by sFiyatTipi, so
                        ' "2" reads FIYAT2. The value is then given 2 decimals, its separators are
                        ' removed, and it is filled to 8 characters with "0".
                        Dim srcfiyat = sayiuzunlukkontrol(FormatNumber(irow("FIYAT" & sFiyatTipi & ""), 2).Replace(".", "").Replace(",", ""), 8, "0")

                        objWriterDAT.WriteLine(sayivar & "" & vbTab & "" & aciklamasrc & vbTab & "" & aciklamasrc & vbTab & "" & srcfiyat & vbTab & "0" & "  " & vbTab & "0" & "   " & vbTab & "0" & Trim(irow("sBarkod")) & vbTab & sGramaj & vbTab & "0" & "  " & vbTab)

                    End If
                End If
            Else
            End If
            p += 1
            Progress.Progress(p, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) & irow("sKodu").ToString & "" & vbTab & KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) & "" & irow("sAciklama").ToString)
        Next
        Finally
        objWriterDAT.Close()
        Progress.HideProgress()
        End Try
    End Sub

End Class
