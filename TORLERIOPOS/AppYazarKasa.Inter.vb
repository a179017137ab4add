' Converts the stock rows in dataset1 into the fixed-layout product files that the POS reads. It
' builds them locally under C:, in a folder for the given depot, and then copies them onto the
' target path. One pass over the rows writes URUN.DAT and TOPTAN.DAT and fills ds_Inter with
' barcode, PLU, line number and class codes for each product. After that, five
' dosyaolusturINTER_IDX passes run, and finally each local file that exists is copied over the
' target file. The class field sayi is the shared counter behind the line numbers.
Imports System.Data.OleDb
Imports System.Resources
Imports System.IO
Imports DevExpress.XtraSplashScreen
Imports FastReport
Partial Public Class AppYazarKasa

    ''' <summary>
    ''' The sFiyatTipi argument must convert with CDbl, and sGramaj is the prefix used for
    ''' five-digit weighed barcodes. Rows are skipped entirely unless FIYAT1 is above 0 and below
    ''' 1000000000 and sBarkod is numeric with at least five characters.
    ''' </summary>
    Private Sub dosyaolusturINTER(ByVal sPath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, ByVal sDepo As String)

        Dim sBarkod As String
        Dim sYenibarkod As String
        Dim sUrun As String
        Dim sSatir As String = ""
        Dim sFiyat As Object
        Dim sPlu As Object
        Dim sBirimTipi As Object
        Dim sKdvTipi As String = ""
        Dim sPath1 As String = ""

        Dim comboxTexts As New ComboBox
        Dim sSinir As String = ":"

        ' Remote-desktop client shares already form a full root, so they get no separator. A plain
        ' drive letter such as D gets ":" so the path starts at D:.
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            sSinir = "" 'TABLET GELDİGİ ZAMAN NETWORK A GÖRE DEGISIR
        End If
        ' These are the destination files, and they are only overwritten in the copy step at the
        ' end.
        Dim sDosyaismi As String = yol("" & sPath & sSinir & sFile & "\posgenel\URUN.DAT")
        Dim sDosyaismiBarkod As String = yol("" & sPath & sSinir & sFile & "\posgenel\BARKOD.IDX")
        Dim sDosyaismiPLU As String = yol("" & sPath & sSinir & sFile & "\posgenel\PLUNO.IDX")

        ' Local working copies live under C:, in one subfolder per depot, so separate depots never
        ' overwrite each other's build.
        Dim sDosyaismi2 = yol("C:" & sFile & "\posgenel\" & sDepo & "\URUN.DAT")
        Dim sDosyaismiBarkod2 = yol("C:" & sFile & "\posgenel\" & sDepo & "\BARKOD.IDX")
        Dim sDosyaismiPLU2 = yol("C:" & sFile & "\posgenel\" & sDepo & "\PLUNO.IDX")
        Dim sDosyaismiREYON2 = yol("C:" & sFile & "\posgenel\" & sDepo & "\REYON.DAT")
        Dim sDosyaismiGRUP2 = yol("C:" & sFile & "\posgenel\" & sDepo & "\GRUP.DAT")
        Dim sDosyaismiOZEL2 = yol("C:" & sFile & "\posgenel\" & sDepo & "\OZELKOD.DAT")
        Dim sDosyaismiTOPTAN2 = yol("C:" & sFile & "\posgenel\" & sDepo & "\TOPTAN.DAT")

        Dim sDosyaismiREYON = yol("" & sPath & sSinir & sFile & "\posgenel\REYON.DAT")
        Dim sDosyaismiGRUP = yol("" & sPath & sSinir & sFile & "\posgenel\GRUP.DAT")
        Dim sDosyaismiOZEL = yol("" & sPath & sSinir & sFile & "\posgenel\OZELKOD.DAT")
        Dim sDosyaismiTOPTAN As String = yol("" & sPath & sSinir & sFile & "\posgenel\TOPTAN.DAT")


        ' Deleting before AppendText makes each of these four files start empty, so a rerun never
        ' appends onto the last run's data. REYON, GRUP and OZELKOD are not deleted here.
        Dim dosyaoku_da As New System.IO.FileInfo(sDosyaismi2)

        If dosyaoku_da.Exists Then
            dosyaoku_da.Delete()
        End If
        Dim dosyaoku_barkod As New System.IO.FileInfo(sDosyaismiBarkod2)

        If dosyaoku_barkod.Exists Then
            dosyaoku_barkod.Delete()
        End If
        Dim dosyaoku_Plu As New System.IO.FileInfo(sDosyaismiPLU2)

        If dosyaoku_Plu.Exists Then
            dosyaoku_Plu.Delete()
        End If

        Dim dosyaoku_toptan As New System.IO.FileInfo(sDosyaismiTOPTAN2)

        If dosyaoku_toptan.Exists Then
            dosyaoku_toptan.Delete()
        End If

        Dim objWriter_da As StreamWriter = System.IO.File.AppendText(sDosyaismi2)  'TABLET GELDİGİ ZAMAN NETWORK A GÖRE DEGISIR
        Dim objWriter_barkod As StreamWriter = System.IO.File.AppendText(sDosyaismiBarkod2)  'TABLET GELDİGİ ZAMAN NETWORK A GÖRE DEGISIR
        Dim objWriter_Plu As StreamWriter = System.IO.File.AppendText(sDosyaismiPLU2)  'TABLET GELDİGİ ZAMAN NETWORK A GÖRE DEGISIR
        Dim objWriter_TOPTAN As StreamWriter = System.IO.File.AppendText(sDosyaismiTOPTAN2)  'TABLET GELDİGİ ZAMAN NETWORK A GÖRE DEGISIR
        ' sayi is the running count of distinct PLUs written to URUN.DAT in this run, and it is
        ' reset so numbering restarts at 1.
        sayi = 0

        Dim islemBaglantisi As New OleDbConnection
        islemBaglantisi.ConnectionString = connection
        Dim islem As New OleDbCommand
        islem.Connection = islemBaglantisi
        islem.CommandTimeout = 0


        islemBaglantisi.Open()

        ' Cleared first so the table holds only rows from this run when the index passes that
        ' follow are called.
        ds_Inter.Tables(0).Clear()


        SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)
        Dim i As Integer = 0

        ' Any failure in the loop closes all four writers, the connection and the splash form,
        ' then rethrows the original exception with its stack intact.
        Try
        For Each RowDetail As System.Data.DataRow In dataset1.Tables(0).Rows
            If RowDetail.Item("FIYAT1") > 0 And RowDetail.Item("FIYAT1") < 1000000000 Then
                Dim sBarkoduzunlukhesapla As Integer
                If IsNumeric(RowDetail.Item("sBarkod")) Then
                    sBarkod = Trim(RowDetail.Item("sBarkod").ToString())
                    If IsDBNull(sBarkod) Then
                        sBarkoduzunlukhesapla = 0
                    Else
                        sBarkoduzunlukhesapla = sBarkod.Length
                    End If


                    ' Changing FIYAT1 writes back into the source DataRow itself. Because the
                    ' price filter has already run for this row, the row stays in, but its price
                    ' becomes 0 whenever FIYAT1 is the value used.
                    If RowDetail.Item("sBirimCinsi1") = "P" Then
                        RowDetail.Item("FIYAT1") = 0

                    End If

                    ' When the price type is not 1, lFiyat wins unless it is 0. For example, with
                    ' type 2, FIYAT1 10 and lFiyat 8, the price is 8; with lFiyat 0, it falls back
                    ' to 10.
                    If CDbl(sFiyatTipi) <> 1 Then
                        If RowDetail.Item("lFiyat") = 0 Then
                            sFiyat = RowDetail.Item("FIYAT1")
                        Else
                            sFiyat = RowDetail.Item("lFiyat")
                        End If
                    Else
                        sFiyat = RowDetail.Item("FIYAT1")
                    End If
                    ' Barcodes with fewer than five characters skip all output, including the
                    ' ds_Inter row.
                    If sBarkoduzunlukhesapla >= 5 Then
                        'DİKKAT!!!PLUDA GRAMAJ VAR BARKOD DA GRAMAJ ÇIKAR BURADAN!TÜM BARKODLARI 13 VEYA 8LİK YAPMAK GEREK
                        If (Len(sBarkod) = 13) Then
                            sYenibarkod = sBarkod
                            sYenibarkod = degeruzunlukkontrol(sYenibarkod, 20)
                            sBirimTipi = "H"
                        ElseIf (Len(sBarkod) = 8) Then
                            sYenibarkod = sBarkod
                            sYenibarkod = degeruzunlukkontrol(sYenibarkod, 20)
                            sBirimTipi = "H"
                        ElseIf (Len(Trim(sBarkod)) = 5) Then
                            If Trim(RowDetail.Item("sBirimCinsi1")) = "ADT" Then
                                sYenibarkod = "28"
                            Else
                                sYenibarkod = sGramaj
                            End If
                            sYenibarkod = sYenibarkod + sBarkod
                            sYenibarkod = degeruzunlukkontrol(sYenibarkod, 20)
                            sBirimTipi = "E"
                        ElseIf (Len(sBarkod) > 14) Then
                            sYenibarkod = sBarkod
                            sYenibarkod = Strings.Left(sYenibarkod, 13)
                            sYenibarkod = degeruzunlukkontrol(sYenibarkod, 20)
                            sBirimTipi = "H"
                        ElseIf (Len(sBarkod) = 6) Then
                            ' CInt drops leading zeros, so "001234" becomes "1234" before it is
                            ' padded.
                            sBarkod = CInt(sBarkod)
                            sYenibarkod = sBarkod
                            sYenibarkod = degeruzunlukkontrol(sYenibarkod, 20)
                            sBirimTipi = "H"
                        Else
                            sYenibarkod = sBarkod
                            sYenibarkod = degeruzunlukkontrol(sYenibarkod, 20)
                            sBirimTipi = "H"
                        End If

                        ' The name always starts with a space and is upper-cased. Colour without
                        ' size gives 13 characters of description, then a backslash, then 5 of
                        ' colour. Colour and size give 10, 4 and 3 characters. Size without colour
                        ' keeps the plain description.
                        sUrun = " " & UCase(Trim(RowDetail.Item("sAciklama").ToString()))
                        If Not Trim(RowDetail.Item("sRenkAdi").ToString()) = "" And Trim(RowDetail.Item("sBeden")) = "" Then
                            sUrun = " " & UCase(Strings.Left(Trim(RowDetail.Item("sAciklama").ToString()), 13)) & "\" & Strings.Left(Trim(RowDetail.Item("sRenkAdi")), 5)
                        ElseIf Not Trim(RowDetail.Item("sRenkAdi").ToString()) = "" And Not Trim(RowDetail.Item("sBeden")) = "" Then
                            sUrun = " " & UCase(Strings.Left(Trim(RowDetail.Item("sAciklama").ToString()), 10)) & "\" & Strings.Left(Trim(RowDetail.Item("sRenkAdi")), 4) & "\" & Strings.Left(Trim(RowDetail.Item("sBeden")), 3)
                        End If
                        Dim sSIRA As Object

                        ' An empty unit becomes ADET. A unit of exactly P sets type P, which
                        ' overrides H or E.
                        sSIRA = UCase(RowDetail.Item("sBirimCinsi1"))
                        If sSIRA = "" Then sSIRA = "ADET"
                        sSIRA = degeruzunlukkontrol(sSIRA, 4)
                        If sSIRA = "P" Then
                            sBirimTipi = "P"
                        End If
                        sKdvTipi = ""
                        ' The first two characters of the VAT code have any dot removed, so "8.00"
                        ' gives "8" before padding to width 2.
                        sKdvTipi &= sayiuzunlukkontrol(Replace(Strings.Left(RowDetail.Item("sKdvTipi"), 2), ".", ""), 2, "0")
                        ' The PLU is the last six characters of nStokID, padded to six characters
                        ' with "0".
                        sPlu = UCase(Strings.Right(RowDetail.Item("nStokID"), 6))
                        sPlu = sayiuzunlukkontrol(sPlu, 6, "0")

                        ' Both separators are removed, so 12.5 becomes "1250" and 1234.5 becomes
                        ' "123450" in any culture.
                        Dim sFiyatn As Object = sayiuzunlukkontrol(FormatNumber(sFiyat, 2).Replace(".", "").Replace(",", ""), 9, "0")


                        sYenibarkod = degeruzunlukkontrol(Trim(sYenibarkod), 20)
                        sUrun = degeruzunlukkontrol(Trim(sUrun), 20)

                        ' Only the first row per PLU is written to URUN.DAT and TOPTAN.DAT. A
                        ' later row with the same PLU still goes into ds_Inter, carrying the SATIR
                        ' of that PLU's line.
                        If Not comboxTexts.Items.Contains(sPlu) = True Then
                            sayi = sayi + 1
                            sSatir = sayiuzunlukkontrol(sayi, 6, "0")
                            If Trim(RowDetail.Item("sBirimCinsi1").ToString()) = "P" Then
                                sBirimTipi = "P"
                            End If
                            ' The URUN.DAT record is "1", then PLU, barcode, name, price, VAT,
                            ' unit and type, joined with no separators.
                            objWriter_da.WriteLine(1 & sPlu & sYenibarkod & sUrun & sFiyatn & sKdvTipi & sSIRA & sBirimTipi)
                            comboxTexts.Items.Add(sPlu)
                            ' TOPTAN.DAT gets a comma-separated line only when the purchase VAT
                            ' code is not blank: the barcode, the two-digit purchase VAT, and then
                            ' "0" followed by the price field.
                            If Not Trim(RowDetail.Item("sAlisKdvTipi")) = "" Then
                                objWriter_TOPTAN.WriteLine(Trim(sYenibarkod) & "," & sayiuzunlukkontrol(Replace(Strings.Left(RowDetail.Item("sAlisKdvTipi"), 2), ".", ""), 2, "0") & ",0" & sFiyatn)
                            End If
                        End If

                        Dim sDataRow As DataRow
                        sDataRow = ds_Inter.Tables.Item(0).NewRow
                        sDataRow("BARKOD") = sYenibarkod
                        sDataRow("PLU") = sPlu
                        ' SATIR is the PLU's position in the list plus one, which matches the sayi
                        ' value it received when it was first written. If PLU 000123 was the third
                        ' new PLU, every later row with that PLU also gets SATIR 000003.
                        sDataRow("SATIR") = sayiuzunlukkontrol(comboxTexts.Items.IndexOf(sPlu) + 1, 6, "0")
                        ' Each class code uses its last four characters. A blank value, or any
                        ' error while reading or formatting it, stores an empty string so one bad
                        ' column does not abort the export.
                        Try
                            If Not Trim(RowDetail.Item("sSinifKodu5").ToString()) = "" Then
                                sDataRow("REYON") = sayiuzunlukkontrol_deger(Strings.Right(Trim(RowDetail.Item("sSinifKodu5").ToString()), 4), 4, "0")
                            Else
                                sDataRow("REYON") = ""
                            End If
                        Catch ex As Exception
                            sDataRow("REYON") = ""
                        End Try

                        Try
                            If Not Trim(RowDetail.Item("sSinifKodu6").ToString()) = "" Then
                                sDataRow("GRUP") = sayiuzunlukkontrol_deger(Strings.Right(Trim(RowDetail.Item("sSinifKodu6").ToString()), 4), 4, "0")
                            Else
                                sDataRow("GRUP") = ""
                            End If
                        Catch ex As Exception
                            sDataRow("GRUP") = ""
                        End Try

                        Try
                            If Not Trim(RowDetail.Item("sSinifKodu7").ToString()) = "" Then
                                sDataRow("OZELKOD") = sayiuzunlukkontrol_deger(Strings.Right(Trim(RowDetail.Item("sSinifKodu7").ToString()), 4), 4, "0")
                            Else
                                sDataRow("OZELKOD") = ""
                            End If
                        Catch ex As Exception
                            sDataRow("OZELKOD") = ""
                        End Try

                        ds_Inter.Tables(0).Rows.Add(sDataRow)
                        sDataRow = Nothing
                    End If

                End If

            End If
            i = i + 1
        Next
        Catch ex As Exception
            objWriter_da.Close()
            objWriter_barkod.Close()
            objWriter_Plu.Close()
            objWriter_TOPTAN.Close()
            islemBaglantisi.Close()
            SplashScreenManager.CloseForm()
            Throw
        End Try

        ' The writers are closed before the index passes and the copy step, so the files on disk
        ' are complete when they are read.
        islemBaglantisi.Close()
        objWriter_da.Close()
        objWriter_barkod.Close()
        objWriter_Plu.Close()
        objWriter_TOPTAN.Close()

        ' The five passes take indexes 0 to 4 and run in that order, after ds_Inter is fully
        ' built.
        dosyaolusturINTER_IDX(0, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(1, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(2, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(3, sPath, sFile, sDepo)
        dosyaolusturINTER_IDX(4, sPath, sFile, sDepo)

        Dim fi_FIYAT As New System.IO.FileInfo(sDosyaismi2)
        Dim fi_Barkod As New System.IO.FileInfo(sDosyaismiBarkod2)
        Dim fi_PLU As New System.IO.FileInfo(sDosyaismiPLU2)

        Dim fi_REYON As New System.IO.FileInfo(sDosyaismiREYON2)
        Dim fi_OZEL As New System.IO.FileInfo(sDosyaismiOZEL2)
        Dim fi_Grup As New System.IO.FileInfo(sDosyaismiGRUP2)

        Dim fi_TOPTAN As New System.IO.FileInfo(sDosyaismiTOPTAN2)

        ' The copy runs after the index passes, so whatever local files exist at that point
        ' replace the target files. A local file that is absent leaves its target untouched.
        If fi_FIYAT.Exists Then
            fi_FIYAT.CopyTo(sDosyaismi, True)
        End If
        If fi_Barkod.Exists Then
            fi_Barkod.CopyTo(sDosyaismiBarkod, True)
        End If
        If fi_PLU.Exists Then
            fi_PLU.CopyTo(sDosyaismiPLU, True)
        End If
        If fi_REYON.Exists Then
            fi_REYON.CopyTo(sDosyaismiREYON, True)
        End If

        If fi_OZEL.Exists Then
            fi_OZEL.CopyTo(sDosyaismiOZEL, True)
        End If

        If fi_Grup.Exists Then
            fi_Grup.CopyTo(sDosyaismiGRUP, True)
        End If

        If fi_TOPTAN.Exists Then
            fi_TOPTAN.CopyTo(sDosyaismiTOPTAN, True)
        End If
        ' The helper ComboBox is a control, so it is disposed here rather than left to the garbage
        ' collector.
        comboxTexts.Items.Clear()
        comboxTexts.Dispose()
        comboxTexts = Nothing

        SplashScreenManager.CloseForm()

    End Sub
End Class
