' Writes product price files for weighing scales from the rows of dataset1.Tables(0), with one
' routine for each target file layout. Each routine builds the target path from a folder and a
' file name and deletes any existing file. It keeps only rows with a price above zero and below
' 1,000,000,000 and a numeric five-character barcode. It maps Turkish dotted and accented capitals
' to ASCII, fits the description to a fixed width and turns the price into a digits-only string
' through sayiuzunlukkontrol. The class-level Progress form is shown with the row count before the
' loop, advanced once per row and hidden at the end.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.IO
Imports DevExpress.XtraSplashScreen
Partial Public Class AppYazarKasa
    ''' <summary>
    ''' Shared progress form: each routine calls ShowProgress with the row total, Progress once per
    ''' row and HideProgress at the end, so it must already be created before any routine runs.
    ''' </summary>
    Private WithEvents Progress As frmProgress

#Region "TERAZİLER"
    ''' <summary>
    ''' Writes every qualifying product as a fixed-width record, concatenates all records into one
    ''' string and writes that string once at the end; sGramaj is not used here.
    ''' </summary>
    Private Sub dosyaolusturCASLP15R(ByVal spath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)

        Dim sira As New String("")
        Dim stmp As New String("")
        Dim haftacontent As New String("")
        Dim aciklama As String
        Dim fiyat
        Dim kontrol As String = ":"
        Dim objectWriter As StreamWriter
        Dim sFullPath As String
        Dim sBarkod As String

        Dim posfiyat2 As Integer
        Dim toplamadedi, bosyeradedt, sol As Integer


        ' For the four \\tsclient drive shares the folder and file name are joined directly; any
        ' other spath gets a colon between them, so spath "C" and sFile "\terazi.plu" give
        ' "C:\terazi.plu".
        If spath = "\\tsclient\C" Or spath = "\\tsclient\D" Or spath = "\\tsclient\E" Or spath = "\\tsclient\F" Then
            kontrol = ""
        End If

        sFullPath = spath & kontrol & sFile

        ' An existing file is deleted first so that AppendText starts an empty file instead of
        ' adding to the old content.
        Dim fInfo As New FileInfo(sFullPath)
        If fInfo.Exists = True Then
            fInfo.Delete()
        Else

        End If

        objectWriter = File.AppendText(sFullPath)
        ' sayi is a class-level counter shared with dosyaolusturishida; it is reset here and
        ' supplies the four-character sequence number.
        sayi = 0
        aciklama = ""

        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim say As Integer = 0

        For Each dRow As DataRow In dataset1.Tables(0).Rows
            ' Rows whose price is zero or less or 1,000,000,000 or more, and rows with a
            ' non-numeric barcode, are skipped but still advance the progress bar below.
            If (dRow("FIYAT1") > 0 And dRow("FIYAT1") < 1000000000) Then
                If IsNumeric(dRow("sBarkod")) Then

                    ' The number is taken before the five-character barcode test, so a numeric
                    ' barcode of another length still uses up a sequence number and leaves a gap.
                    sayi = sayi + 1
                    ' Right-aligns the counter in four characters: 7 becomes "   7", 42 becomes "
                    ' 42" and 999 becomes " 999"; from 1000 on, the number is used as it is.
                    If sayi < 10 Then
                        sira = "   "
                        sira = sira & sayi
                    ElseIf sayi < 100 Then
                        sira = "  "
                        sira = sira & sayi
                    ElseIf sayi < 1000 Then
                        sira = " "
                        sira = sira & sayi
                    Else
                        sira = "" & sayi
                    End If


                    sBarkod = Trim(dRow("sBarkod"))

                    If IsDBNull(dRow("sBarkod")) = True Then
                        posfiyat2 = 0
                    Else
                        posfiyat2 = sBarkod.Length
                    End If

                    ' sFiyatTipi is compared with the number 1 after conversion; for any other
                    ' type lFiyat is used unless it is 0, in which case FIYAT1 is the fallback.
                    If sFiyatTipi <> 1 Then
                        If dRow("lFiyat") = 0 Then
                            fiyat = dRow("FIYAT1")
                        Else
                            fiyat = dRow("lFiyat")
                        End If
                    Else
                        fiyat = dRow("FIYAT1")
                    End If

                    ' Only barcodes whose trimmed length is exactly five are written.
                    If posfiyat2 = 5 Then
                        If Len(Trim(dRow("sBarkod"))) = 5 Then
                            stmp = ""
                            stmp = stmp & Trim(dRow("sBarkod"))
                        End If

                        ' The description is sAciklama and sRenkAdi joined by a space, uppercased,
                        ' with Turkish capitals mapped to their ASCII look-alikes.
                        aciklama = UCase((dRow("sAciklama") + " ") + (dRow("sRenkAdi")))
                        aciklama = aciklama.Replace("İ", "I")
                        aciklama = aciklama.Replace("Ş", "S")
                        aciklama = aciklama.Replace("Ç", "C")
                        aciklama = aciklama.Replace("Ğ", "G")
                        aciklama = aciklama.Replace("Ü", "U")
                        aciklama = aciklama.Replace("Ö", "O")
                        toplamadedi = 56
                        bosyeradedt = Len(aciklama)
                        ' Pads to 56 characters by inserting spaces at the original end, so "ELMA"
                        ' (4 characters) gains 52 spaces; longer text is cut to 56.
                        If Len(aciklama) < 56 Then
                            sol = toplamadedi - bosyeradedt
                            For i As Integer = 1 To sol
                                aciklama = aciklama.Insert(bosyeradedt, " ")
                            Next
                        Else
                            aciklama = Strings.Left(aciklama, 56)
                        End If

                        ' FormatNumber gives two decimals and both separators are stripped, so
                        ' 12.5 becomes "1250" and 1,234.50 becomes "123450"; the digits are then
                        ' passed to sayiuzunlukkontrol with length 7 and fill character "0".
                        fiyat = sayiuzunlukkontrol(FormatNumber(fiyat, 2).Replace(".", "").Replace(",", ""), 7, "0")

                        ' Each record is the sequence number, the description and the price,
                        ' followed by fixed filler fields around the barcode; records are joined
                        ' with no separator between them.
                        haftacontent = haftacontent + (sira + aciklama & fiyat & "0" & "  " & 0 & "   0" & stmp & 0 & " 000")

                    End If


                Else

                End If
            End If
            ' Advanced for every row, whether written or skipped, so the count reaches the total
            ' given to ShowProgress.
            say = say + 1
            Progress.Progress(say, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) + dRow("sKodu").ToString() + vbTab + KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) + dRow("sAciklama").ToString())
        Next

        Dim mysatir As String
        mysatir = haftacontent
        ' The whole concatenated content goes out as one line followed by a single line break.
        objectWriter.WriteLine(mysatir)


        objectWriter.Close()
        Progress.HideProgress()

    End Sub

    ''' <summary>
    ''' Uses the same row filter and character mapping as the routine above but writes one
    ''' tab-separated line per product, numbers lines with its own local counter sayac and leaves
    ''' sayi untouched.
    ''' </summary>
    Private Sub dosyaolusturOLIVETTILP15(ByVal path As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String)
        Dim sira As New String("")
        Dim stmp As New String("")
        Dim aciklama As String
        Dim fiyat As Object, sayac As Integer
        ' The colon is always inserted between path and sFile, with no special case for \\tsclient
        ' shares.
        Dim sFullPath As String = path & ":" & sFile
        Dim sBarkod As String
        Dim posfiyat2 As Integer
        Dim toplamadedi, bosyeradedt, sol As Integer

        If sFullPath = "" Then
            sFullPath = "c:\terazi\terazi.plu"
        End If

        Dim fInfo As New FileInfo(sFullPath)
        If fInfo.Exists = True Then
            fInfo.Delete()
        Else

        End If

        Dim objectWriter As StreamWriter
        objectWriter = File.AppendText(sFullPath)
        sayac = 0

        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Dim say As Integer = 0

        sayac = 0

        For Each dRow As DataRow In dataset1.Tables(0).Rows
            If (dRow("FIYAT1") > 0 And dRow("FIYAT1") < 1000000000) Then
                If IsNumeric(dRow("sBarkod")) Then
                    sayac = sayac + 1
                    If sayac < 10 Then
                        sira = "   "
                        sira = sira & sayac
                    ElseIf sayac < 100 Then
                        sira = "  "
                        sira = sira & sayac
                    ElseIf sayac < 1000 Then
                        sira = " "
                        sira = sira & sayac
                    Else
                        sira = "" & sayac
                    End If


                    sBarkod = Trim(dRow("sBarkod"))

                    If IsDBNull(dRow("sBarkod")) = True Then
                        posfiyat2 = 0
                    Else
                        posfiyat2 = sBarkod.Length
                    End If

                    If sFiyatTipi <> 1 Then
                        If dRow("lFiyat") = 0 Then
                            fiyat = dRow("FIYAT1")
                        Else
                            fiyat = dRow("lFiyat")
                        End If
                    Else
                        fiyat = dRow("FIYAT1")
                    End If

                    If posfiyat2 = 5 Then
                        If Len(Trim(dRow("sBarkod"))) = 5 Then
                            stmp = sGramaj
                            stmp = stmp & Trim(dRow("sBarkod"))
                            stmp = stmp & "000000"
                        End If
                        ' Only sAciklama is used here, fitted to 28 characters by the same padding
                        ' or truncation.
                        aciklama = ""
                        aciklama += UCase(dRow("sAciklama"))
                        aciklama = aciklama.Replace("İ", "I")
                        aciklama = aciklama.Replace("Ş", "S")
                        aciklama = aciklama.Replace("Ç", "C")
                        aciklama = aciklama.Replace("Ğ", "G")
                        aciklama = aciklama.Replace("Ü", "U")
                        aciklama = aciklama.Replace("Ö", "O")
                        toplamadedi = 28
                        bosyeradedt = Len(aciklama)
                        If Len(aciklama) < 28 Then
                            sol = toplamadedi - bosyeradedt
                            For i As Integer = 1 To sol
                                aciklama = aciklama.Insert(bosyeradedt, " ")
                            Next
                        Else
                            aciklama = Strings.Left(aciklama, 28)
                        End If

                        ' The written price is read from the column named "FIYAT" plus sFiyatTipi,
                        ' for example FIYAT2 when sFiyatTipi is "2", not from the fiyat chosen
                        ' above, and is brought to 8 digits; the line then holds the sequence
                        ' number, the description twice, this price and fixed filler fields, and
                        ' ends with a tab.
                        fiyat = sayiuzunlukkontrol(FormatNumber(dRow("FIYAT" & sFiyatTipi & ""), 2).Replace(".", "").Replace(",", ""), 8, "0")
                        ' The barcode field is "0" followed by the trimmed sBarkod value.
                        objectWriter.WriteLine(sira & vbTab & aciklama & vbTab & aciklama & vbTab & fiyat & vbTab & "  " & "0" & vbTab & "   " & "0" & vbTab & "0" + Trim(dRow("sBarkod")) & vbTab & "0" & "0" & vbTab & "  " & "0" & vbTab)
                    End If


                Else

                End If
            End If
            say = say + 1
            Progress.Progress(say, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) + dRow("sKodu").ToString() + vbTab + KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) + dRow("sAciklama").ToString())
        Next
        ' The file is closed only after the loop finishes.
        objectWriter.Close()
        Progress.HideProgress()
    End Sub

    ''' <summary>
    ''' Writes one line per product: a code made of a prefix, the barcode and six zeros, then a
    ''' space, a 25-character description and an 8-digit price; when bToledo is True, a space and
    ''' the trimmed barcode are added at the end.
    ''' </summary>
    Private Sub dosyaolusturishida(ByVal spath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, Optional ByVal bToledo As Boolean = False)
        Dim stmp As New String("")
        Dim aciklama As String
        Dim fiyat As String
        Dim kontrol As String = ":"
        Dim objectWriter As StreamWriter
        Dim sFullPath As String
        Dim sBarkod As String
        Dim posfiyat2 As Integer
        Dim toplamadedi, bosyeradedt, sol As Integer

        If spath = "\\tsclient\C" Or spath = "\\tsclient\D" Or spath = "\\tsclient\E" Or spath = "\\tsclient\F" Then
            kontrol = ""
        End If

        sFullPath = spath & kontrol & sFile

        Dim fInfo As New FileInfo(sFullPath)
        If fInfo.Exists = True Then
            fInfo.Delete()
        Else

        End If

        objectWriter = File.AppendText(sFullPath)
        sayi = 0
        aciklama = ""
        ' The wait form and the progress bar are both shown here; the Finally block below closes
        ' the writer and hides both even if a row raises an exception.
        SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
        Progress.ShowProgress(dataset1.Tables(0).Rows.Count, "Terazi Dosyası Oluşturuluyor...")
        Try
        Dim say As Integer = 0

        For Each dRow As DataRow In dataset1.Tables(0).Rows
            If (dRow("FIYAT1") > 0 And dRow("FIYAT1") < 1000000000) Then
                If IsNumeric(dRow("sBarkod")) Then


                    sBarkod = Trim(dRow("sBarkod"))

                    If IsDBNull(dRow("sBarkod")) = True Then
                        posfiyat2 = 0
                    Else
                        posfiyat2 = sBarkod.Length
                    End If

                    If sFiyatTipi <> 1 Then
                        If dRow("lFiyat") = 0 Then
                            fiyat = dRow("FIYAT1")
                        Else
                            fiyat = dRow("lFiyat")
                        End If
                    Else
                        fiyat = dRow("FIYAT1")
                    End If

                    If posfiyat2 = 5 Then
                        If Len(Trim(dRow("sBarkod"))) = 5 Then
                            ' Items whose first unit is "ADT" get the prefix "028" and all others
                            ' get sGramaj, so "ADT" with barcode 12345 gives "02812345000000".
                            If Trim(dRow("sBirimCinsi1")) = "ADT" Then
                                stmp = "028"
                            Else

                                stmp = sGramaj
                            End If
                            stmp = stmp & Trim(dRow("sBarkod"))
                            stmp = stmp & "000000"
                        End If

                        ' Starts with a leading space; when sRenkAdi is non-empty, sAciklama is
                        ' cut to 10 characters and followed by "\" and the first 10 characters of
                        ' sRenkAdi, plus "\" and the first 3 of sBeden when that is non-empty, so
                        ' ARMUT, SARI and L give " ARMUT\SARI\L".
                        aciklama = " " + UCase(Trim(dRow("sAciklama").ToString()))

                        If (Trim(dRow("sRenkAdi").ToString()) <> "") And Trim(dRow("sBeden")) = "" Then
                            aciklama = " " + UCase(Strings.Left(Trim(dRow("sAciklama").ToString()), 10)) + "\" + Strings.Left(Trim(dRow("sRenkAdi")), 10)
                        ElseIf (Trim(dRow("sRenkAdi").ToString()) <> "") And Trim(dRow("sBeden")) <> "" Then
                            aciklama = " " + UCase(Strings.Left(Trim(dRow("sAciklama").ToString()), 10)) + "\" + Strings.Left(Trim(dRow("sRenkAdi")), 10) + "\" + Strings.Left(Trim(dRow("sBeden")), 3)
                        End If

                        aciklama = aciklama.Replace("İ", "I")
                        aciklama = aciklama.Replace("Ş", "S")
                        aciklama = aciklama.Replace("Ç", "C")
                        aciklama = aciklama.Replace("Ğ", "G")
                        aciklama = aciklama.Replace("Ü", "U")
                        aciklama = aciklama.Replace("Ö", "O")
                        ' The fixed width here is 25, with the leading space included.
                        toplamadedi = 25
                        bosyeradedt = Len(aciklama)
                        If Len(aciklama) < 25 Then
                            sol = toplamadedi - bosyeradedt
                            For i As Integer = 1 To sol
                                aciklama = aciklama.Insert(bosyeradedt, " ")
                            Next
                        Else
                            aciklama = Strings.Left(aciklama, 25)
                        End If

                        ' Uses the same digit conversion as the other routines, to 8 characters,
                        ' applied to the lFiyat or FIYAT1 value chosen above.
                        fiyat = sayiuzunlukkontrol(FormatNumber(fiyat, 2).Replace(".", "").Replace(",", ""), 8, "0")

                        If bToledo = False Then
                            objectWriter.WriteLine(stmp & " " & aciklama & fiyat)
                        ElseIf bToledo = True Then
                            objectWriter.WriteLine(stmp & " " & aciklama & fiyat & " " & sBarkod)
                        End If

                        ' sayi is increased only after a line is written, so after the call it
                        ' holds the number of lines in the file.
                        sayi = sayi + 1
                    End If

                Else

                End If
            End If
            say = say + 1
            Progress.Progress(say, KeyCode.Sorgu_sDil("StokKodu:", KeyCode.sDil) + dRow("sKodu").ToString() + vbTab + KeyCode.Sorgu_sDil("Adı:", KeyCode.sDil) + dRow("sAciklama").ToString())
        Next
        Finally
        ' These calls sit in the Finally block, so the file, the progress form and the wait form
        ' are released whether or not the loop completed.
        objectWriter.Close()
        Progress.HideProgress()
        SplashScreenManager.CloseForm()
        End Try
    End Sub
#End Region
End Class
