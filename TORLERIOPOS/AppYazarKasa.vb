' Exports product rows from dataset1 into fixed-width text files under a WNPOS folder. Each run
' first writes the product, equivalent-barcode, PLUNO.IDX and TOPTAN files into a local staging
' folder under C:. It then copies whichever staging files exist to the target drive or \\tsclient
' share. During the loop it fills ds_Inter with one row per exported barcode, linking each barcode
' to its PLU line number and class codes, and calls dosyaolusturWINCOR_IDX for 0 to 4 only after
' that table is complete and the writers are closed. The shared counter sayi and a ComboBox item
' list keep PLU lines unique and numbered.
Imports DevExpress.XtraSplashScreen

Partial Public Class AppYazarKasa

    ''' <summary>
    ''' Connection string for the OleDb connection opened during the export; shared by all
    ''' instances.
    ''' </summary>
    Public Shared connection As String
    ''' <summary>
    ''' Holds the last formatted sale price, as digits with separators stripped and padded to 12
    ''' characters; shared across instances and overwritten for each exported row.
    ''' </summary>
    Public Shared fiyat As Object
    ''' <summary>
    ''' Source rows; table 0 must have the columns the export reads, such as FIYAT1, lFiyat,
    ''' sBarkod, sBirimCinsi1, nStokID, sKdvTipi and the sSinifKodu class codes.
    ''' </summary>
    Public dataset1 As DataSet
    ''' <summary>
    ''' Table 0 is emptied and refilled by each export with BARKOD, PLU, SATIR, REYON, GRUP and
    ''' OZELKOD values.
    ''' </summary>
    Public ds_Inter As DataSet
    ''' <summary>
    ''' Count of distinct PLU lines written in the current export; reset to 0 at its start.
    ''' </summary>
    Public sayi As Object

    ''' <summary>
    ''' sPath is a drive letter or a \\tsclient share and sFile the folder under it. sGramaj
    ''' prefixes 5-digit barcodes, sDepo names the staging subfolder and sEk is appended to the urun
    ''' and muadil file names. sFiyatTipi 1 forces FIYAT1 as the sale price.
    ''' </summary>
    Private Sub dosyaolusturWINCOR(ByVal sPath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, ByVal sDepo As String, Optional ByVal sEk As String = "")

        Dim sSatir2, sSatir3, sSatir3a, sSatir4, sSatir5, sSatir6, sSatir7, sSatir8, sSatir9, sSatir11, sSatir12 As String
        Dim sSatir13, sSatir14 As String

        Dim sDosyaOlusturulacak As String = ""
        Dim sSatirIDX As String
        Dim drow As DataRow

        Dim myConnection As OleDb.OleDbConnection
        Dim myCommand As OleDb.OleDbCommand

        Dim sFiyat1 As String
        Dim sFiyat2 As String
        Dim sFiyat3 As String
        Dim sFiyat4 As String

        Dim sAktarilacakFiyat As String

        Dim sFark1 As String
        Dim sFark2 As String

        Dim sBirimMiktar1 As String
        Dim sBirimMiktar2 As String

        Dim sAciklama As String
        Dim sGecici As String
        Dim sEnaz As Object
        Dim sBARKODUZUNLUGU As Integer
        Dim tekurunu As ComboBox

        Dim sDosyaAdi, sDosyaAdi_MUADIL, sPlunoIDX As String
        Dim sDosyaAdi_GER, sDosyaAdi_MUADIL_GER, sPlunoIDX_GER, sWINCOR_REYON_GER, sWINCOR_GRUP_GER, sWINCOR_OZELKOD_GER, sWINCOR_TOPTAN_GER As String
        Dim sWINCOR_REYON_COP, sWINCOR_GRUP_COP, sWINCOR_OZELKOD_COP, sWINCOR_TOPTAN_COP As String

        sSatir3a = ""
        sSatirIDX = ""
        tekurunu = New ComboBox

        ' Fields that rows never set keep these defaults on every line; sFiyat3 and sFiyat4 stay a
        ' padded zero throughout.
        sFiyat1 = sayiuzunlukkontrol("0", 12, " ")
        sFiyat2 = sayiuzunlukkontrol("0", 12, " ")
        sFiyat3 = sayiuzunlukkontrol("0", 12, " ")
        sFiyat4 = sayiuzunlukkontrol("0", 12, " ")
        sAktarilacakFiyat = sayiuzunlukkontrol("0", 12, "0")

        sSatir6 = degeruzunlukkontrol(" ", 20)
        sSatir5 = degeruzunlukkontrol(" ", 60)
        sSatir2 = "ADET"
        sSatir3 = "ADET"
        sSatir4 = "    "
        sBirimMiktar1 = "   1.00000"
        sBirimMiktar2 = "   1.00000"
        sSatir11 = "         0"
        sSatir12 = "00000000000000000000990000000000"
        sSatir7 = degeruzunlukkontrol(" ", 10)
        sSatir8 = degeruzunlukkontrol(" ", 20)
        sSatir13 = sayiuzunlukkontrol("0", 12, " ")
        sSatir14 = sayiuzunlukkontrol("0", 12, " ")
        sSatir9 = " "
        sFark2 = ":"

        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            sFark2 = ""
        End If

        sDosyaAdi = yol("" + sPath + sFark2 + sFile + "\WNPOS\urun" + sEk + ".TXT")
        sDosyaAdi_MUADIL = yol("" + sPath + sFark2 + sFile + "\WNPOS\muadil" + sEk + ".TXT")
        sPlunoIDX = yol("" + sPath + sFark2 + sFile + "\WNPOS\PLUNO.IDX")

        ' Staging files are built under C: in the sDepo subfolder and reach the target paths above
        ' only through the copies at the end.
        sDosyaAdi_GER = yol("C:" + sFile + "\WNPOS\" + sDepo + "\urun" + sEk + ".txt")
        sDosyaAdi_MUADIL_GER = yol("C:" + sFile + "\WNPOS\" + sDepo + "\muadil" + sEk + ".txt")
        sPlunoIDX_GER = yol("C:" + sFile + "\WNPOS\" + sDepo + "\PLUNO.IDX")
        sWINCOR_REYON_GER = yol("C:" + sFile + "\WNPOS\" + sDepo + "\REYON.DAT")
        sWINCOR_GRUP_GER = yol("C:" + sFile + "\WNPOS\" + sDepo + "\GRUP.DAT")
        sWINCOR_OZELKOD_GER = yol("C:" + sFile + "\WNPOS\" + sDepo + "\OZELKOD.DAT")
        sWINCOR_TOPTAN_GER = yol("C:" + sFile + "\WNPOS\" + sDepo + "\TOPTAN.DAT")

        ' The REYON, GRUP and OZELKOD files are not written in this method; they are copied from
        ' staging at the end only if they exist there.
        sWINCOR_REYON_COP = yol("" + sPath + sFark2 + sFile + "\WNPOS\REYON.DAT")
        sWINCOR_GRUP_COP = yol("" + sPath + sFark2 + sFile + "\WNPOS\GRUP.DAT")
        sWINCOR_OZELKOD_COP = yol("" + sPath + sFark2 + sFile + "\WNPOS\OZELKOD.DAT")
        sWINCOR_TOPTAN_COP = yol("" + sPath + sFark2 + sFile + "\WNPOS\TOPTAN.DAT")

        ' ilk olarak urun  dosyasini siliyoruz
        Dim di As New IO.FileInfo(sDosyaAdi_GER)
        ' The writers below append, so old staging files are deleted first to keep the previous
        ' run's lines out. REYON, GRUP and OZELKOD staging files are not deleted here.
        If di.Exists Then
            di.Delete()
        End If

        '====================
        di = New IO.FileInfo(sDosyaAdi_MUADIL_GER)
        If di.Exists Then
            di.Delete()
        End If

        '====================
        di = New IO.FileInfo(sPlunoIDX_GER)
        If di.Exists Then
            di.Delete()
        End If

        '====================
        di = New IO.FileInfo(sWINCOR_TOPTAN_GER)
        If di.Exists Then
            di.Delete()
        End If

        Dim sw As IO.StreamWriter
        sw = IO.File.AppendText(sDosyaAdi_GER)

        Dim sw1 As IO.StreamWriter
        sw1 = IO.File.AppendText(sDosyaAdi_MUADIL_GER)

        Dim swREYON As IO.StreamWriter
        swREYON = IO.File.AppendText(sPlunoIDX_GER)

        Dim swTOPTAN As IO.StreamWriter
        swTOPTAN = IO.File.AppendText(sWINCOR_TOPTAN_GER)


        sayi = 0

        '--------------------------------------------

        myConnection = New OleDb.OleDbConnection
        myConnection.ConnectionString = connection

        myCommand = New OleDb.OleDbCommand
        myCommand.Connection = myConnection
        ' A timeout of 0 means no command time limit.
        myCommand.CommandTimeout = 0
        myConnection.Open()

        ' ds_Inter must already hold a table with the output columns; it starts each run empty.
        ds_Inter.Tables(0).Clear()

        ' The wait form stays up until CloseForm at the end of the method.
        SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)

        Dim say As Integer = 0

        For Each drow In dataset1.Tables(0).Rows

            ' Rows whose FIYAT1 is 0 or less, or 1,000,000,000 or more, and rows with a
            ' non-numeric barcode are skipped completely; they reach neither the files nor
            ' ds_Inter.
            If drow("FIYAT1") > 0 And drow("FIYAT1") < 1000000000 Then

                If IsNumeric(drow("sBarkod")) Then

                    sFark1 = Trim(drow("sBarkod").ToString)


                    If IsDBNull(sFark1) Then
                        sBARKODUZUNLUGU = 0
                    Else
                        sBARKODUZUNLUGU = sFark1.Length
                    End If

                    ' Setting FIYAT1 to 0 changes the row in dataset1 itself. For unit P, the
                    ' price therefore becomes 0 unless sFiyatTipi is not 1 and lFiyat is nonzero.
                    If drow("sBirimCinsi1") = "P" Then
                        drow("FIYAT1") = 0
                    End If
                    ' Any sFiyatTipi other than 1 prefers lFiyat and falls back to FIYAT1 when
                    ' lFiyat is 0.
                    If Not sFiyatTipi = 1 Then
                        If drow("lFiyat") = 0 Then
                            sAktarilacakFiyat = drow("FIYAT1")
                        Else
                            sAktarilacakFiyat = drow("lFiyat") ' YENI FIYAT ALANINA YUKLENEN TUTARI ALIYORUM
                        End If
                    Else
                        sAktarilacakFiyat = drow("FIYAT1")
                    End If

                    sFiyat1 = sayiuzunlukkontrol(sorgu_sayi(drow("FIYAT2"), 0), 12, "0")
                    sFiyat2 = sayiuzunlukkontrol(sorgu_sayi(drow("FIYAT3"), 0), 12, "0")

                    ' Barcodes shorter than 5 digits are skipped here.
                    If sBARKODUZUNLUGU >= 5 Then

                        ' Barcodes of 13 and 8 digits pass unchanged. A 5-digit barcode gets a
                        ' prefix, "27" for unit ADT or sGramaj otherwise, plus flag T. One longer
                        ' than 14 keeps its first 13 digits, and a 6-digit one loses leading zeros
                        ' through CInt, so "001234" becomes "1234". Any other length, including 7
                        ' and 14, passes as it is.
                        If Len(sFark1) = 13 Then

                            sGecici = sFark1
                            sGecici = degeruzunlukkontrol(sGecici, 30)
                            ' sEnaz is the one-character flag written near the end of the product
                            ' line: blank for most barcodes, T for prefixed 5-digit ones.
                            sEnaz = " "

                        ElseIf Len(sFark1) = 8 Then
                            sGecici = sFark1
                            sGecici = degeruzunlukkontrol(sGecici, 30)
                            sEnaz = " "

                        ElseIf Len(Trim(sFark1)) = 5 Then
                            ' gramaj ile uzat
                            If Trim(drow("sBirimCinsi1")) = "ADT" Then
                                sGecici = "27"
                            Else
                                sGecici = sGramaj
                            End If

                            sGecici = sGecici + sFark1

                            sGecici = degeruzunlukkontrol(sGecici, 30)
                            sEnaz = "T"
                        Else

                            If Len(sFark1) > 14 Then
                                sGecici = sFark1
                                sGecici = Strings.Left(sGecici, 13)
                                sGecici = degeruzunlukkontrol(sGecici, 30)
                                sEnaz = " "
                            ElseIf Len(sFark1) = 6 Then
                                sFark1 = CInt(sFark1)
                                sGecici = sFark1
                                sGecici = degeruzunlukkontrol(sGecici, 30)
                                sEnaz = " "
                            Else
                                sGecici = sFark1
                                sGecici = degeruzunlukkontrol(sGecici, 30)
                                sEnaz = " "
                            End If
                        End If

                        ' With a colour but no size, the description is cut to 35 characters plus
                        ' \ and 5 colour characters. With both, it is 33 characters plus \, 4
                        ' colour and 3 size characters. A size without a colour leaves the full
                        ' description.
                        sAciklama = UCase(Trim(drow("sAciklama").ToString))

                        If Not Trim(drow("sRenkAdi").ToString) = "" And Trim(drow("sBeden")) = "" Then
                            sAciklama = UCase(Strings.Left(Trim(drow("sAciklama").ToString), 35)) & "\" & Strings.Left(Trim(drow("sRenkAdi")), 5)
                        Else
                            If Not Trim(drow("sRenkAdi").ToString) = "" And Not Trim(drow("sBeden")) = "" Then
                                sAciklama = UCase(Strings.Left(Trim(drow("sAciklama").ToString), 33)) & "\" & Strings.Left(Trim(drow("sRenkAdi")), 4) & "\" & Strings.Left(Trim(drow("sBeden")), 3)
                            End If
                        End If

                        ' Only sSatir2 falls back to ADET on an empty unit; sSatir3 keeps the
                        ' empty value.
                        sSatir2 = UCase(drow("sBirimCinsi1"))
                        sSatir3 = UCase(drow("sBirimCinsi1"))

                        If sSatir2 = "" Then
                            sSatir2 = "ADET"
                        End If


                        sSatir2 = degeruzunlukkontrol(sSatir2, 4)
                        sSatir3 = degeruzunlukkontrol(sSatir3, 4)

                        If sSatir2 = "P" Then
                            sEnaz = " "
                        End If

                        ' A blank VAT type is written back to the source row as 00.
                        If Trim(drow("sKdvTipi")) = "" Then
                            drow("sKdvTipi") = "00"
                        End If


                        sSatir3a = ""
                        ' Keeps the first two characters, drops dots and pads to two with zeros.
                        ' So "18" stays "18", and "8.00" becomes "8" before padding.
                        sSatir3a = sSatir3a & sayiuzunlukkontrol(Replace(Strings.Left(drow("sKdvTipi"), 2), ".", "", 1, -1, CompareMethod.Binary), 2, "0")

                        ' The last 6 characters of nStokID form the PLU key used for
                        ' de-duplication and as the first field of the product line.
                        sSatir6 = UCase(Strings.Right(drow("nStokID"), 6))

                        sSatir6 = degeruzunlukkontrol(sSatir6, 30)

                        ' FormatNumber gives two decimals in the current culture, and both
                        ' separators are removed, so 1234.5 becomes "123450" whatever symbols the
                        ' culture uses. The result is the price in hundredths.
                        fiyat = sayiuzunlukkontrol(FormatNumber(sAktarilacakFiyat, 2).Replace(".", "").Replace(",", ""), 12, " ")
                        ' sFiyat1 and sFiyat2 already hold FIYAT2 and FIYAT3 and are reformatted
                        ' the same way as the sale price.
                        sFiyat1 = sayiuzunlukkontrol(FormatNumber(sFiyat1, 2).Replace(".", "").Replace(",", ""), 12, " ")
                        sFiyat2 = sayiuzunlukkontrol(FormatNumber(sFiyat2, 2).Replace(".", "").Replace(",", ""), 12, " ")
                        sGecici = degeruzunlukkontrol(Trim(sGecici), 30)

                        sAciklama = degeruzunlukkontrol(Trim(sAciklama), 40)

                        ' These Try blocks turn a missing column or failing conversion into blank
                        ' fields instead of stopping the export.
                        Try
                            If Not Trim(drow("sSinifKodu5").ToString) = "" Then
                                ' Takes the last 10 characters of sSinifKodu5 padded with spaces;
                                ' sSinifKodu6 below keeps 20 padded with zeros.
                                sSatir7 = sayiuzunlukkontrol_deger(Strings.Right(Trim(drow("sSinifKodu5").ToString), 10), 10, " ")
                            Else
                                sSatir7 = degeruzunlukkontrol(" ", 10)
                            End If
                        Catch ex As Exception
                            sSatir7 = degeruzunlukkontrol(" ", 10)
                        End Try

                        Try
                            If Not Trim(drow("sSinifKodu6").ToString) = "" Then
                                sSatir8 = sayiuzunlukkontrol_deger(Strings.Right(Trim(drow("sSinifKodu6").ToString), 20), 20, "0")
                            Else
                                sSatir8 = degeruzunlukkontrol(" ", 20)
                            End If
                        Catch ex As Exception
                            sSatir8 = degeruzunlukkontrol(" ", 20)
                        End Try


                        ' tekurunu's item list is an ordered set of PLUs already written, so each
                        ' PLU gets one product line even when several barcodes share it.
                        If Not tekurunu.Items.Contains(sSatir6) Then

                            ' sayi increases only for a new PLU, so it equals that PLU's position
                            ' in tekurunu.
                            sayi = sayi + 1

                            sSatirIDX = sayiuzunlukkontrol(sayi, 6, "0")

                            ' Unit P overrides the barcode flag with P on the product line.
                            If Trim(drow("sBirimCinsi1").ToString) = "P" Then
                                sEnaz = "P"
                            End If

                            ' Fields are joined with no separator, so each piece must keep its
                            ' padded width for the columns to line up.
                            sw.WriteLine( _
sSatir6.ToString & _
sAciklama.ToString & _
sSatir2.ToString & _
sSatir3.ToString & _
sSatir4.ToString & _
sSatir5.ToString & _
sBirimMiktar1.ToString & _
sBirimMiktar2.ToString & _
fiyat.ToString & _
sFiyat1.ToString & _
sFiyat2.ToString & _
sFiyat3.ToString & _
sFiyat4.ToString & _
sSatir3a.ToString & _
sSatir11.ToString & _
sSatir11.ToString & _
sSatir11.ToString & _
sSatir11.ToString & _
sSatir12.ToString & _
sSatir7.ToString & _
"0" & _
sSatir8.ToString & _
"000000000000000000000000100000000000" & _
sSatir13.ToString & _
sSatir14.ToString & _
sEnaz.ToString & _
sSatir9.ToString & _
degeruzunlukkontrol("00B00", 28).ToString)

                            tekurunu.Items.Add(sSatir6)
                            ' A TOPTAN line is written only for a new PLU with a purchase VAT
                            ' type. It holds the trimmed barcode, that VAT padded to two digits,
                            ' then ",0" joined directly to the padded price.
                            If Not Trim(drow("sAlisKdvTipi")) = "" Then


                                swTOPTAN.WriteLine(Trim(sGecici) & "," & _
              sayiuzunlukkontrol(Replace(Strings.Left(drow("sAlisKdvTipi"), 2), ".", "", 1, -1, CompareMethod.Binary), 2, "0") & ",0" & fiyat)


                            End If
                        Else

                        End If

                        Dim dr_yeni As DataRow
                        ' ds_Inter was cleared before the loop and gets one row per exported
                        ' barcode. Rows for a repeated PLU carry the SATIR of that PLU's line.
                        dr_yeni = ds_Inter.Tables(0).NewRow


                        dr_yeni("BARKOD") = sGecici
                        dr_yeni("PLU") = sSatir6
                        ' IndexOf is zero-based, hence the +1; the third distinct PLU gives
                        ' "000003", its line in the product file.
                        dr_yeni("SATIR") = sayiuzunlukkontrol(tekurunu.Items.IndexOf(sSatir6) + 1, 6, "0")


                        Try
                            If Not Trim(drow("sSinifKodu5").ToString) = "" Then
                                ' REYON, GRUP and OZELKOD take the last 4 characters of
                                ' sSinifKodu5, 6 and 7 padded with zeros. They are empty when the
                                ' code is blank or unreadable.
                                dr_yeni("REYON") = sayiuzunlukkontrol_deger(Strings.Right(Trim(drow("sSinifKodu5").ToString), 4), 4, "0")
                            Else
                                dr_yeni("REYON") = ""
                            End If
                        Catch ex As Exception
                            dr_yeni("REYON") = ""
                        End Try


                        Try
                            If Not Trim(drow("sSinifKodu6").ToString) = "" Then
                                dr_yeni("GRUP") = sayiuzunlukkontrol_deger(Strings.Right(Trim(drow("sSinifKodu6").ToString), 4), 4, "0")
                            Else
                                dr_yeni("GRUP") = ""
                            End If
                        Catch ex As Exception
                            dr_yeni("GRUP") = ""
                        End Try

                        Try
                            If Not Trim(drow("sSinifKodu7").ToString) = "" Then
                                dr_yeni("OZELKOD") = sayiuzunlukkontrol_deger(Strings.Right(Trim(drow("sSinifKodu7").ToString), 4), 4, "0")
                            Else
                                dr_yeni("OZELKOD") = ""
                            End If
                        Catch ex As Exception
                            dr_yeni("OZELKOD") = ""
                        End Try

                        ds_Inter.Tables(0).Rows.Add(dr_yeni)
                        dr_yeni = Nothing
                    End If
                End If
            Else

            End If

            say = say + 1

        Next

        ' The writers are closed before dosyaolusturWINCOR_IDX runs and before any copy, so the
        ' staging files hold every written line.
        myConnection.Close()

        '======================

        sw.Close()
        sw1.Close()
        swREYON.Close()
        swTOPTAN.Close()

        ' Each index call runs only after ds_Inter has been fully filled by the loop.
        dosyaolusturWINCOR_IDX(0, sPath, sFile, sDepo, sEk)
        dosyaolusturWINCOR_IDX(1, sPath, sFile, sDepo, sEk)
        dosyaolusturWINCOR_IDX(2, sPath, sFile, sDepo, sEk)
        dosyaolusturWINCOR_IDX(3, sPath, sFile, sDepo, sEk)
        dosyaolusturWINCOR_IDX(4, sPath, sFile, sDepo, sEk)

        Dim dinfo1 As New IO.FileInfo(sDosyaAdi_GER)
        Dim dinfo2 As New IO.FileInfo(sDosyaAdi_MUADIL_GER)
        Dim dinfo3 As New IO.FileInfo(sPlunoIDX_GER)
        Dim dinfo4 As New IO.FileInfo(sWINCOR_REYON_GER)
        Dim dinfo5 As New IO.FileInfo(sWINCOR_OZELKOD_GER)
        Dim dinfo6 As New IO.FileInfo(sWINCOR_GRUP_GER)
        Dim dinfo7 As New IO.FileInfo(sWINCOR_TOPTAN_GER)

        ' Each staging file that exists overwrites its target; a missing one leaves the target as
        ' it was.
        If dinfo1.Exists Then
            dinfo1.CopyTo(sDosyaAdi, True)
        End If

        If dinfo2.Exists Then
            dinfo2.CopyTo(sDosyaAdi_MUADIL, True)
        End If

        If dinfo3.Exists Then
            dinfo3.CopyTo(sPlunoIDX, True)
        End If

        If dinfo4.Exists Then
            dinfo4.CopyTo(sWINCOR_REYON_COP, True)
        End If

        If dinfo5.Exists Then
            dinfo5.CopyTo(sWINCOR_OZELKOD_COP, True)
        End If

        If dinfo6.Exists Then
            dinfo6.CopyTo(sWINCOR_GRUP_COP, True)
        End If

        If dinfo7.Exists Then
            dinfo7.CopyTo(sWINCOR_TOPTAN_COP, True)
        End If

        ' The ComboBox serves only as a list, so it is released here together with the wait form.
        tekurunu.Items.Clear()
        tekurunu.Dispose()
        tekurunu = Nothing
        SplashScreenManager.CloseForm()

    End Sub


End Class
