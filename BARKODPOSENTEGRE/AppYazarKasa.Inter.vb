' Builds the product files for the POS from the rows in dataset1 and publishes them to a target
' folder. Each accepted stock row is turned into a fixed-width line in URUN.DAT and, when it has a
' purchase VAT code, a line in TOPTAN.DAT, both written in a local staging folder on C:. The same
' rows also fill ds_Inter with barcode, PLU, line number and class codes. After the writers are
' closed, dosyaolusturINTER_IDX runs for selectors 0 to 4, and then every staged file that exists
' is copied over the target copy. The class-level counter sayi and the table ds_Inter are reset
' here on each run.
Imports System.Data.OleDb
Imports System.IO
Imports System.Management
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSplashScreen

Partial Public Class AppYazarKasa


    Private Sub dosyaolusturINTER(ByVal sPath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, ByVal sDepo As String)
        Dim sBarkod, sAciklamaa, sBirim, sNumara As String
        Dim sFiyat As Object
        Dim sDosya, sourcefile, sBarcodeIndexFile, Plu, PluIndex As String

        Dim sSayi As String = ""


        Dim cmb As New ComboBox

        Dim z As String = ":"

        ' For these UNC share roots no colon is inserted. For example, sPath "D" with sFile
        ' "\MARKET" gives "D:\MARKET\posgenel\URUN.DAT", while "\\tsclient\C" gives
        ' "\\tsclient\C\MARKET\posgenel\URUN.DAT".
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then z = ""

        sDosya = "" & sPath & z & sFile & "\posgenel\URUN.DAT"
        sBarcodeIndexFile = "" & sPath & z & sFile & "\posgenel\BARKOD.IDX"
        PluIndex = "" & sPath & z & sFile & "\posgenel\PLUNO.IDX"

        ' The staging copies live under C:, in a per-depot subfolder of posgenel. The target
        ' copies built above sit directly in posgenel under sPath.
        sourcefile = "C:" & sFile & "\posgenel\" & sDepo & "\URUN.DAT"
        Dim BarcodeIndexFile = "C:" & sFile & "\posgenel\" & sDepo & "\BARKOD.IDX"
        Dim PluIndexFile = "C:" & sFile & "\posgenel\" & sDepo & "\PLUNO.IDX"

        Dim DepartmentFiles = "C:" & sFile & "\posgenel\" & sDepo & "\REYON.DAT"
        Dim RaceFiles = "C:" & sFile & "\posgenel\" & sDepo & "\GRUP.DAT"
        Dim UDPFiles = "C:" & sFile & "\posgenel\" & sDepo & "\OZELKOD.DAT"
        Dim ProFiles = "C:" & sFile & "\posgenel\" & sDepo & "\TOPTAN.DAT"

        Dim targetfile = "" & sPath & z & sFile & "\posgenel\REYON.DAT"
        Dim georacefile = "" & sPath & z & sFile & "\posgenel\GRUP.DAT"
        Dim targetfile2 = "" & sPath & z & sFile & "\posgenel\OZELKOD.DAT"
        Dim targetprofile = "" & sPath & z & sFile & "\posgenel\TOPTAN.DAT"

        ' Stale staged files are removed so that AppendText below starts from an empty file.
        ' REYON, GRUP and OZELKOD are not deleted here; they are only copied later if they exist.
        Dim fi As New System.IO.FileInfo(sourcefile)
        If fi.Exists Then
            fi.Delete()
        End If

        Dim fi2 As New System.IO.FileInfo(BarcodeIndexFile)
        If fi2.Exists Then
            fi2.Delete()
        End If

        Dim fi3 As New System.IO.FileInfo(PluIndexFile)
        If fi3.Exists Then
            fi3.Delete()
        End If

        Dim fi7 As New System.IO.FileInfo(ProFiles)
        If fi7.Exists Then
            fi7.Delete()
        End If

        Dim objWriter As System.IO.StreamWriter
        Dim objWriter2 As System.IO.StreamWriter
        Dim objWriter3 As System.IO.StreamWriter
        Dim objWriter7 As System.IO.StreamWriter

        objWriter = System.IO.File.AppendText(sourcefile)
        objWriter2 = System.IO.File.AppendText(BarcodeIndexFile)
        objWriter3 = System.IO.File.AppendText(PluIndexFile)
        objWriter7 = System.IO.File.AppendText(ProFiles)

        ' sayi is not declared in this method. Its reset restarts the count of product lines
        ' written in this run.
        sayi = 0

        Dim sqlconn As New OleDbConnection
        sqlconn.ConnectionString = connection
        Dim sql As New OleDbCommand
        sql.Connection = sqlconn
        sql.CommandTimeout = 0
        sqlconn.Open()

        ' The table is emptied so it holds only this run's rows. The wait form opened here is
        ' closed either in the Catch block or at the end of the method.
        ds_Inter.Tables(0).Clear()
        SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
        Dim x As Integer
        x = 0


        Dim stokbarkod As String


        Dim satir As String = ""

        Dim i As Integer

        Dim sBirimkg As String



        Try
        For Each row As DataRow In dataset1.Tables(0).Rows

            ' A row is used only when FIYAT1 is above 0 and below 1,000,000,000 and sBarkod is
            ' numeric. Any other row is skipped and produces neither a file line nor a ds_Inter
            ' row.
            If row("FIYAT1") > 0 And row("FIYAT1") < 1000000000 Then
                If IsNumeric(row("sBarkod")) = True Then



                    stokbarkod = Trim(row("sBarkod").ToString())

                    If IsDBNull(stokbarkod) Then
                        i = 0
                    Else
                        i = stokbarkod.Length
                    End If

                    ' A unit of "P" zeroes FIYAT1. That zero reaches the file only when sFiyatTipi
                    ' is 1, or when lFiyat is 0.
                    If row("sBirimCinsi1") = "P" Then row("FIYAT1") = 0

                    ' When sFiyatTipi is not 1, lFiyat is used unless it is 0, in which case
                    ' FIYAT1 is used. For example, with lFiyat 0 and FIYAT1 12.5 the price is
                    ' 12.5.
                    If sFiyatTipi <> 1 Then
                        If row("lFiyat") = 0 Then
                            sFiyat = row("FIYAT1")
                        Else
                            sFiyat = row("lFiyat")
                        End If
                    Else
                        sFiyat = row("FIYAT1")
                    End If


                    ' Barcodes shorter than 5 characters are dropped. Lengths of 13 and 8 pass
                    ' through unchanged, and so do the lengths not listed below (7, 9 to 12 and
                    ' 14). Every case except the 5-character one sets the flag "H".
                    If i >= 5 Then

                        If Len(stokbarkod) = 13 Then
                            sBarkod = stokbarkod
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            sBirimkg = "H"
                        ElseIf Len(stokbarkod) = 8 Then
                            sBarkod = stokbarkod
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            sBirimkg = "H"
                        ElseIf Len(Trim(stokbarkod)) = 5 Then
                            If Trim(row("sBirimCinsi1")) = "ADT" Then
                                sBarkod = "28"
                            Else
                                sBarkod = sGramaj
                            End If
                            sBarkod = sBarkod & stokbarkod
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            sBirimkg = "E"
                        ElseIf Len(stokbarkod) > 14 Then
                            sBarkod = stokbarkod
                            ' Codes longer than 14 characters keep only their first 13.
                            sBarkod = Left(sBarkod, 13)
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            sBirimkg = "H"

                        ElseIf Len(stokbarkod) = 6 Then
                            ' The round trip through CInt drops leading zeros, so "012345" becomes
                            ' "12345".
                            stokbarkod = CInt(stokbarkod)
                            sBarkod = stokbarkod
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            sBirimkg = "H"
                        Else
                            sBarkod = stokbarkod
                            sBarkod = degeruzunlukkontrol(sBarkod, 20)
                            sBirimkg = "H"
                        End If


                        sAciklamaa = " " & UCase(Trim(row("sAciklama").ToString()))

                        If Trim(row("sRenkAdi").ToString()) <> "" And Trim(row("sBeden")) = "" Then
                            sAciklamaa = " " & UCase(Left(Trim(row("sAciklama").ToString()), 13)) + "\" + Left(Trim(row("sRenkAdi")), 5)
                        ElseIf Trim(row("sRenkAdi").ToString()) <> "" And Trim(row("sBeden")) <> "" Then
                            sAciklamaa = " " & UCase(Left(Trim(row("sAciklama").ToString()), 10)) + "\" + Left(Trim(row("sRenkAdi")), 4) + "\" + Left(Trim(row("sBeden")), 3)
                        End If

                        ' An empty unit becomes "ADET", and the result goes through
                        ' degeruzunlukkontrol with width 4.
                        sBirim = UCase(row("sBirimCinsi1"))
                        If sBirim = "" Then sBirim = "ADET"

                        sBirim = degeruzunlukkontrol(sBirim, 4)

                        If sBirim = "P" Then
                            sBirimkg = "P"
                        End If

                        sNumara = ""

                        ' The VAT field is the first two characters of sKdvTipi with dots removed,
                        ' so "8.00" gives "8" before sayiuzunlukkontrol is applied with width 2
                        ' and "0".
                        sNumara = sNumara & sayiuzunlukkontrol(Replace(Left(row("sKdvTipi"), 2), ".", ""), 2, "0")


                        ' The PLU is the last 6 characters of nStokID.
                        Plu = UCase(Right(row("nStokID"), 6))
                        Plu = sayiuzunlukkontrol(Plu, 6, "0")


                        ' FormatNumber gives two decimals with no digit grouping. Removing commas
                        ' removes the decimal comma under a comma-decimal culture, so 12.5 becomes
                        ' "1250" there. Under a dot-decimal culture the dot stays.
                        sFiyat = sayiuzunlukkontrol(FormatNumber(sFiyat, 2, , , TriState.False).Replace(",", ""), 9, "0")

                        sBarkod = degeruzunlukkontrol(Trim(sBarkod), 20)
                        sAciklamaa = degeruzunlukkontrol(Trim(sAciklamaa), 20)

                        ' cmb serves as the set of PLUs already written. Only the first row for a
                        ' PLU writes to URUN.DAT and TOPTAN.DAT, and later rows with the same PLU
                        ' still add a ds_Inter row.
                        If cmb.Items.Contains(Plu) = False Then
                            sayi = sayi + 1
                            satir = sayiuzunlukkontrol(sayi, 6, "0")

                            If Trim(row("sBirimCinsi1").ToString()) = "P" Then
                                sBirimkg = "P"
                            End If


                            ' The record is "1", then PLU, barcode, description, price, VAT field,
                            ' unit and flag, with no separators.
                            objWriter.WriteLine(1 & Plu & sBarkod & sAciklamaa & sFiyat & sNumara & sBirim & sBirimkg)
                            cmb.Items.Add(Plu)


                            If Trim(row("sAlisKdvTipi")) <> "" Then

                                ' The TOPTAN line is the trimmed barcode, a comma, the purchase
                                ' VAT code built the same way as sNumara, then ",0" and the price.
                                objWriter7.WriteLine(Trim(sBarkod) & "," & sayiuzunlukkontrol(Replace(Left(row("sAlisKdvTipi"), 2), ".", ""), 2, "0") & ",0" & sFiyat)

                            End If


                        End If


                        ' Each cmb.Items.Add directly follows its WriteLine, so a PLU's position
                        ' in cmb matches its line in URUN.DAT.
                        Dim newrow As DataRow = ds_Inter.Tables(0).NewRow()
                        newrow("BARKOD") = sBarkod

                        newrow("PLU") = Plu

                        ' For a repeated PLU, satir is set to the line number of the earlier row
                        ' with that PLU.
                        satir = sayiuzunlukkontrol(cmb.Items.IndexOf(Plu) + 1, 6, "0")
                        newrow("SATIR") = satir


                        ' REYON, GRUP and OZELKOD take the last 4 characters of sSinifKodu5, 6 and
                        ' 7 through sayiuzunlukkontrol_deger with width 4. A blank code or any
                        ' exception leaves the column empty.
                        Try
                            If Trim(row("sSinifKodu5").ToString()) <> "" Then
                                newrow("REYON") = sayiuzunlukkontrol_deger(Right(Trim(row("sSinifKodu5").ToString()), 4), 4, "0")
                            Else
                                newrow("REYON") = ""
                            End If
                        Catch ex As Exception
                            newrow("REYON") = ""
                        End Try

                        Try
                            If Trim(row("sSinifKodu6").ToString()) <> "" Then
                                newrow("GRUP") = sayiuzunlukkontrol_deger(Right(Trim(row("sSinifKodu6").ToString()), 4), 4, "0")
                            Else
                                newrow("GRUP") = ""
                            End If
                        Catch ex As Exception
                            newrow("GRUP") = ""
                        End Try

                        Try
                            If Trim(row("sSinifKodu7").ToString()) <> "" Then
                                newrow("OZELKOD") = sayiuzunlukkontrol_deger(Right(Trim(row("sSinifKodu7").ToString()), 4), 4, "0")
                            Else
                                newrow("OZELKOD") = ""
                            End If
                        Catch ex As Exception
                            newrow("OZELKOD") = ""
                        End Try


                        ds_Inter.Tables(0).Rows.Add(newrow)
                        newrow = Nothing

                    End If

                End If
            End If


            x = x + 1
        Next row
        Catch ex As Exception
            ' On failure everything opened is released and the exception is rethrown. The staged
            ' files stay partly written, and nothing is copied to the target.
            objWriter.Close()
            objWriter2.Close()
            objWriter3.Close()
            objWriter7.Close()
            sqlconn.Close()
            SplashScreenManager.CloseForm()
            Throw
        End Try

        sqlconn.Close()

        ' The writers must be closed before the index step and the copies, so that the staged
        ' files are flushed and no longer held open.
        objWriter.Close()
        objWriter2.Close()
        objWriter3.Close()
        objWriter7.Close()

        ' Called in order with selectors 0 to 4, using the same path arguments, after the writers
        ' are closed and before the copy step.
        dosyaolusturINTER_IDX(0, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(1, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(2, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(3, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(4, sPath, sFile, sDepo)

        ' FileInfo objects are created again because the files were created or rewritten after the
        ' earlier checks. Each staged file that exists overwrites its target.
        Dim fiForSourceFile As New System.IO.FileInfo(sourcefile)
        Dim fiForBarcodeIndexFile As New System.IO.FileInfo(BarcodeIndexFile)
        Dim fiForPluIndexFile As New System.IO.FileInfo(PluIndexFile)
        Dim fiForDepartmentFiles As New System.IO.FileInfo(DepartmentFiles)
        Dim fiForUDPFiles As New System.IO.FileInfo(UDPFiles)
        Dim fiForRaceFiles As New System.IO.FileInfo(RaceFiles)
        Dim fiForProFiles As New System.IO.FileInfo(ProFiles)

        If fiForSourceFile.Exists Then fiForSourceFile.CopyTo(sDosya, True)
        If fiForBarcodeIndexFile.Exists Then fiForBarcodeIndexFile.CopyTo(sBarcodeIndexFile, True)
        If fiForPluIndexFile.Exists Then fiForPluIndexFile.CopyTo(PluIndex, True)
        If fiForDepartmentFiles.Exists Then fiForDepartmentFiles.CopyTo(targetfile, True)
        If fiForUDPFiles.Exists Then fiForUDPFiles.CopyTo(targetfile2, True)
        If fiForRaceFiles.Exists Then fiForRaceFiles.CopyTo(georacefile, True)
        If fiForProFiles.Exists Then fiForProFiles.CopyTo(targetprofile, True)



        ' cmb is only an in-memory set for this run and is disposed here.
        cmb.Items.Clear()
        cmb.Dispose()
        cmb = Nothing

        SplashScreenManager.CloseForm()
    End Sub


End Class
