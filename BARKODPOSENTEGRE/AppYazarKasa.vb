' Builds product export files for a point-of-sale terminal from the rows of dataset1 and places
' them under the WNPOS folder of a target path. dosyaolusturWINCOR stages each file on the local
' C: drive in a folder named by sDepo. For each row it filters and normalises the barcode, price,
' VAT and unit, then appends one fixed-width product line per distinct product code and, when a
' purchase VAT type is set, a comma-separated TOPTAN line. Every accepted barcode also becomes a
' row in ds_Inter table 0, linking it to its product code, line counter and three class codes.
' After the loop the writers are closed, dosyaolusturWINCOR_IDX is called, and the staged files
' are copied over those at the target.
Imports System.IO
Imports System.Data.OleDb
Imports System.IO.Ports
Imports System.Math
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OracleClient

Partial Public Class AppYazarKasa


    ''' <summary>
    ''' Connection string for the OleDbConnection opened during the export; it is shared by all
    ''' instances, so setting it once applies everywhere.
    ''' </summary>
    Public Shared connection As String
    ''' <summary>
    ''' Table 0 holds the source rows, and the export writes back into them: FIYAT1 is zeroed for
    ''' unit "P" and an empty sKdvTipi is set to "00".
    ''' </summary>
    Public dataset1 As DataSet
    ''' <summary>
    ''' Table 0 is cleared at the start of each export and refilled with one row per accepted
    ''' barcode; it must already have BARKOD, PLU, SATIR, REYON, GRUP and OZELKOD columns or the row
    ''' assignments throw.
    ''' </summary>
    Public ds_Inter As DataSet

    ''' <summary>
    ''' Untyped shared value holding the formatted price of the row most recently processed; the
    ''' same value feeds both the product line and the TOPTAN line of that row.
    ''' </summary>
    Public Shared fiyat

    ''' <summary>
    ''' sPath is the target root and sFile a sub-path joined directly after the drive part.
    ''' sFiyatTipi picks the price source, sGramaj prefixes five-digit non-ADT barcodes, sDepo names
    ''' the local staging folder, and sEk is appended to the urun and muadil file names.
    ''' </summary>
    Private Sub dosyaolusturWINCOR(ByVal sPath As String, ByVal sFile As String, ByVal sFiyatTipi As String, ByVal sGramaj As String, ByVal sDepo As String, Optional ByVal sEk As String = "")
        Dim sKdvOrani As String = ""
        Dim sSATIR As String = ""
        Dim ListeKod2 As New ComboBox

        Dim sSubeFiyat2 As String = sayiuzunlukkontrol("0", 12, " ")
        Dim sSubeFiyat3 As String = sayiuzunlukkontrol("0", 12, " ")
        ' sSubeFiyat4 and sSubeFiyat5 keep these initial values and are written unchanged in every
        ' product line.
        Dim sSubeFiyat4 As String = sayiuzunlukkontrol("0", 12, " ")
        Dim sSubeFiyat5 As String = sayiuzunlukkontrol("0", 12, " ")
        Dim sYeniFiyat As String = sayiuzunlukkontrol("0", 12, "0")
        Dim tara As Object
        Dim sUrunKodu As String = degeruzunlukkontrol(" ", 20)
        Dim sAciklama As String = degeruzunlukkontrol(" ", 60)
        Dim sBirim1 As String = "ADET"
        Dim sBirim2 As String = "ADET"
        Dim sBirExt As String = "    "
        Dim sIskYok1 As String = "   1.00000"
        Dim sIskYok2 As String = "   1.00000"
        Dim sStokMiktari As String = "         0"
        Dim sDurum2 As String = "00000000000000000000990000000000"
        Dim sCARİ As String = degeruzunlukkontrol(" ", 10)
        Dim sFIRMA As String = degeruzunlukkontrol(" ", 20)
        Dim sAciklamaKodu As String = sayiuzunlukkontrol("0", 12, " ")
        Dim sTanimKodu As String = sayiuzunlukkontrol("0", 12, " ")
        Dim sRafBilgi As String = " "
        Dim fileDirection As String = ":"

        Dim sBarkod As String = ""
        Dim urunismi As String

        Dim ab, urun As StreamWriter
        Dim temp_satir As Integer

        Dim fileUrunTemp, fileURUNTXT, fileMuadilTXT As FileInfo

        Dim sDosyaMuadil As String
        Dim sDosyaURUN As String
        Dim sDosyaMuadilIDX As String
        Dim sDosyaURUNTXT As String
        Dim sDosyaMuadilTXT As String

        Dim sDosyaIDX As String

        Dim sDOSYAREYON As String
        Dim sDOSYAGRUP As String
        Dim sDOSYAOZELKOD As String
        Dim sDOSYATOPTAN As String

        Dim sDOSYAREYONTXT As String
        Dim sDOSYAGRUPTXT As String
        Dim sDOSYAOZELKODTXT As String
        Dim sDOSYATOPTANTXT As String

        Dim dr As DataRow
        Dim dr1 As DataRow

        Dim strbarkod As String = ""
        Dim strbarkodtemp As String = ""

        Dim dosyaMuadil As FileInfo
        Dim dosyaURUN As FileInfo
        Dim dosyaPLU As FileInfo
        Dim muadiltxt As StreamWriter
        Dim urunidx As StreamWriter
        Dim fileReyon As FileInfo
        Dim fileGrupTxt As FileInfo
        Dim fileOzelKodTxt As FileInfo
        Dim fileToptanTxt As FileInfo
        Dim toptanTxt As StreamWriter

        ' Remote-desktop client drive shares already form a full root, so no colon is inserted;
        ' for a plain drive letter such as "D" with sFile "\POS1", the target index becomes
        ' "D:\POS1\WNPOS\PLUNO.IDX".
        Dim url As Boolean = sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F"

        If url Then
            fileDirection = ""
        End If

        sDosyaIDX = sPath + fileDirection & sFile & "\WNPOS\PLUNO.IDX"
        sDosyaMuadil = sPath + fileDirection & sFile & "\WNPOS\muadil" & sEk & ".TXT"
        sDosyaURUN = sPath + fileDirection & sFile & "\WNPOS\urun" & sEk & ".TXT"
        ' Staging copies live on the local C: drive in a folder per sDepo, separate from the
        ' target paths built above, and reach the target only at the end.
        sDosyaURUNTXT = "C:" & sFile & "\WNPOS\" & sDepo & "\urun" + sEk + ".txt"
        sDosyaMuadilTXT = "C:" & sFile & "\WNPOS\" & sDepo & "\muadil" + sEk + ".txt"
        sDosyaMuadilIDX = "C:" & sFile & "\WNPOS\" & sDepo & "\PLUNO.IDX"

        sDOSYAREYON = "C:" & sFile & "\WNPOS\" & sDepo & "\REYON.DAT"
        sDOSYAGRUP = "C:" & sFile & "\WNPOS\" & sDepo & "\GRUP.DAT"
        sDOSYAOZELKOD = "C:" & sFile & "\WNPOS\" & sDepo & "\OZELKOD.DAT"
        sDOSYATOPTAN = "C:" & sFile & "\WNPOS\" & sDepo & "\TOPTAN.DAT"

        sDOSYAREYONTXT = sPath + fileDirection & sFile & "\WNPOS\REYON.DAT"
        sDOSYAGRUPTXT = sPath + fileDirection & sFile & "\WNPOS\GRUP.DAT"
        sDOSYAOZELKODTXT = sPath + fileDirection & sFile & "\WNPOS\OZELKOD.DAT"
        sDOSYATOPTANTXT = sPath + fileDirection & sFile & "\WNPOS\TOPTAN.DAT"

        ' The staged files are deleted first because File.AppendText would otherwise add to the
        ' previous export's content; REYON, GRUP and OZELKOD.DAT staging files are not deleted
        ' here.
        fileUrunTemp = New FileInfo(sDosyaURUNTXT)
        If fileUrunTemp.Exists Then
            fileUrunTemp.Delete()
        End If

        fileMuadilTXT = New FileInfo(sDosyaMuadilTXT)
        If fileMuadilTXT.Exists Then
            fileMuadilTXT.Delete()
        End If

        fileURUNTXT = New FileInfo(sDosyaMuadilIDX)
        If fileURUNTXT.Exists Then
            fileURUNTXT.Delete()
        End If

        fileToptanTxt = New FileInfo(sDOSYATOPTAN)
        If fileToptanTxt.Exists Then
            fileToptanTxt.Delete()
        End If

        ab = File.AppendText(sDosyaURUNTXT)

        muadiltxt = File.AppendText(sDosyaMuadilTXT)
        urunidx = File.AppendText(sDosyaMuadilIDX)

        toptanTxt = File.AppendText(sDOSYATOPTAN)

        ' sayi is the running product-line counter kept outside this method; resetting it makes
        ' the first product line written number 1.
        sayi = 0

        Dim connection As New OleDbConnection
        ' The local variable named connection shadows the shared field, so the field has to be
        ' qualified with the class name here.
        connection.ConnectionString = AppYazarKasa.connection


        Dim command As New OleDbCommand
        command.Connection = connection
        ' A CommandTimeout of 0 makes commands on this connection wait without limit.
        command.CommandTimeout = 0
        connection.Open()

        Me.ds_Inter.Tables(0).Clear()
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(GetType(WaitForm1), False, True)

        temp_satir = 0
        ' A row is kept only if FIYAT1 lies strictly between 0 and 1,000,000,000, sBarkod is
        ' numeric and the trimmed barcode has at least five characters; any other row produces
        ' neither a product line nor a ds_Inter row.
        For Each dr In Me.dataset1.Tables(0).Rows

            If dr!FIYAT1 > 0 And dr!FIYAT1 < 1000000000 Then

                If IsNumeric(dr("sBarkod")) Then

                    sBarkod = Trim(dr("sBarkod").ToString)

                    Dim lSify As Boolean = IsDBNull(sBarkod)

                    Dim sUzunluk As Integer

                    If lSify = True Then
                        sUzunluk = 0
                    Else : sUzunluk = sBarkod.Length
                    End If

                    ' This changes the source row itself, and it happens after the price filter. A
                    ' "P" row therefore still passes and is exported with price 0, unless
                    ' sFiyatTipi differs from 1 and lFiyat is nonzero.
                    If dr("sBirimCinsi1") = "P" Then
                        dr("FIYAT1") = 0
                    End If

                    ' sFiyatTipi is a string compared with the number 1. When it is not 1, lFiyat
                    ' is used if nonzero and FIYAT1 otherwise; when it is 1, FIYAT1 is used.
                    If sFiyatTipi <> 1 Then
                        If dr!lFiyat = 0 Then
                            sYeniFiyat = dr!FIYAT1
                        Else
                            sYeniFiyat = dr!lFiyat
                        End If
                    Else
                        sYeniFiyat = dr!FIYAT1

                    End If

                    sSubeFiyat2 = sayiuzunlukkontrol(sorgu_sayi(dr!FIYAT2, 0), 12, "0")
                    sSubeFiyat3 = sayiuzunlukkontrol(sorgu_sayi(dr!FIYAT3, 0), 12, "0")

                    ' Barcodes of 13 or 8 digits pass unchanged. Five-digit ones get a prefix and
                    ' the "T" flag, e.g. "12345" with unit ADT becomes "2712345". More than 14
                    ' digits are cut to the first 13. Six digits lose leading zeros through CInt,
                    ' e.g. "001234" becomes "1234". All other lengths of 5 or more pass unchanged.
                    If sUzunluk >= 5 Then
                        If Len(sBarkod) = 13 Then
                            strbarkodtemp = sBarkod
                            strbarkod = degeruzunlukkontrol(strbarkodtemp, 30)

                            tara = " "
                        ElseIf Len(sBarkod) = 8 Then
                            strbarkodtemp = sBarkod
                            strbarkod = degeruzunlukkontrol(strbarkodtemp, 30)

                            tara = " "
                        ElseIf Len(Trim(sBarkod)) = 5 Then

                            If Trim(dr!sBirimCinsi1) = "ADT" Then
                                strbarkodtemp = "27"
                            Else
                                strbarkodtemp = sGramaj
                            End If

                            strbarkodtemp += sBarkod
                            strbarkod = degeruzunlukkontrol(strbarkodtemp, 30)

                            tara = "T"

                        Else
                            If Len(sBarkod) > 14 Then
                                strbarkodtemp = sBarkod
                                strbarkodtemp = Microsoft.VisualBasic.Left(strbarkodtemp, 13)
                                strbarkod = degeruzunlukkontrol(strbarkodtemp, 30)

                                tara = " "
                            ElseIf Len(sBarkod) = 6 Then
                                sBarkod = CInt(sBarkod)
                                strbarkodtemp = sBarkod
                                strbarkod = degeruzunlukkontrol(strbarkodtemp, 30)

                                tara = " "
                            Else
                                strbarkodtemp = sBarkod
                                strbarkod = degeruzunlukkontrol(strbarkodtemp, 30)
                                tara = " "
                            End If

                        End If

                        ' With a color only, the name is 35 description characters, a backslash
                        ' and 5 color characters, 41 in all. With color and size it is 33 + 1 + 4
                        ' + 1 + 3 = 42 characters. degeruzunlukkontrol is then applied with width
                        ' 40. A size without a color leaves the plain description.
                        urunismi = UCase(Trim(dr("sAciklama").ToString))
                        If Trim(dr("sRenkAdi").ToString) <> "" And Trim(dr!sBeden.ToString) = "" Then
                            urunismi = UCase(Microsoft.VisualBasic.Left(Trim(dr("sAciklama").ToString), 35)) & "\" & Microsoft.VisualBasic.Left((Trim(dr!sRenkAdi)), 5)
                        ElseIf Trim(dr("sRenkAdi").ToString) <> "" And Trim(dr!sBeden.ToString) <> "" Then
                            urunismi = UCase(Microsoft.VisualBasic.Left(Trim(dr("sAciklama").ToString), 33)) & "\" & Microsoft.VisualBasic.Left((Trim(dr!sRenkAdi)), 4) & "\" & Microsoft.VisualBasic.Left((Trim(dr!sBeden)), 3)
                        End If
                        sBirim1 = UCase(dr("sBirimCinsi1"))
                        sBirim2 = UCase(dr("sBirimCinsi1"))

                        ' Only sBirim1 falls back to "ADET"; sBirim2 keeps the empty unit.
                        If sBirim1 = "" Then sBirim1 = "ADET"
                        sBirim1 = degeruzunlukkontrol(sBirim1, 4)
                        sBirim2 = degeruzunlukkontrol(sBirim2, 4)
                        If sBirim1 = "P" Then tara = " "

                        ' An empty VAT type is written back to the source row as "00", so the Left
                        ' call below has two characters to take.
                        If Trim(dr("sKdvTipi")) = "" Then dr("sKdvTipi") = "00"

                        sKdvOrani = ""
                        ' Takes the first two characters of the VAT type and removes any dot, e.g.
                        ' "18" stays "18" and "8.0" becomes "8", before sayiuzunlukkontrol is
                        ' applied with width 2 and "0".
                        sKdvOrani += sayiuzunlukkontrol((Replace(Microsoft.VisualBasic.Left(dr!sKdvTipi, 2), ".", "")), 2, "0")


                        ' The product code is the last six characters of nStokID, so 1234567 gives
                        ' "234567". Stock IDs sharing their last six characters produce the same
                        ' code, and only the first of them gets a product line.
                        sUrunKodu = UCase(Microsoft.VisualBasic.Right(dr!nStokID, 6))

                        sUrunKodu = degeruzunlukkontrol(sUrunKodu, 30)

                        ' FormatNumber rounds to two decimals, and stripping both "." and ","
                        ' removes the decimal and group separators, giving the price in
                        ' hundredths: 1234.5 becomes "1,234.50" and then "123450".
                        fiyat = sayiuzunlukkontrol(FormatNumber(sYeniFiyat, 2).Replace(".", "").Replace(",", ""), 12, " ")

                        sSubeFiyat2 = sayiuzunlukkontrol(FormatNumber(sSubeFiyat2, 2).Replace(".", "").Replace(",", ""), 12, " ")
                        sSubeFiyat3 = sayiuzunlukkontrol(FormatNumber(sSubeFiyat3, 2).Replace(".", "").Replace(",", ""), 12, " ")

                        strbarkod = degeruzunlukkontrol(Trim(strbarkod), 30)
                        urunismi = degeruzunlukkontrol(Trim(urunismi), 40)
                        ' dr! access throws when the column is absent, so each class-code field
                        ' falls back to blanks instead of aborting the export.
                        Try
                            If Trim(dr!sSinifKodu5.ToString) <> "" Then
                                sCARİ = sayiuzunlukkontrol_deger(Microsoft.VisualBasic.Right(Trim(dr!sSinifKodu5.ToString), 10), 10, " ")
                            Else
                                sCARİ = degeruzunlukkontrol(" ", 10)
                            End If
                        Catch ex As Exception
                            sCARİ = degeruzunlukkontrol(" ", 10)
                        End Try

                        Try
                            If Trim(dr!sSinifKodu6.ToString) <> "" Then
                                sFIRMA = sayiuzunlukkontrol_deger(Microsoft.VisualBasic.Right(Trim(dr!sSinifKodu6.ToString), 20), 20, "0")
                            Else
                                sFIRMA = degeruzunlukkontrol(" ", 20)
                            End If
                        Catch ex As Exception
                            sFIRMA = degeruzunlukkontrol(" ", 20)
                        End Try

                        ' ListeKod2 serves only as the set of product codes already written in
                        ' this run. A later row with the same code, such as a second barcode for
                        ' the same product, skips the product and TOPTAN lines but still gets its
                        ' ds_Inter row.
                        If Not ListeKod2.Items.Contains(sUrunKodu) Then
                            sayi = sayi + 1
                            sSATIR = sayiuzunlukkontrol(sayi, 6, "0")
                            ' A "P" unit overrides the flag chosen from the barcode length,
                            ' including the "T" set for five-digit barcodes.
                            If Trim(dr!sBirimCinsi1.ToString) = "P" Then tara = "P"
                            urun = ab

                            ' Fields are joined in a fixed order with no separators, so any change
                            ' to one field's width shifts every field after it on the line.
                            urun.WriteLine(sUrunKodu.ToString & urunismi.ToString & sBirim1.ToString & sBirim2.ToString & sBirExt.ToString & sAciklama.ToString & sIskYok1.ToString & sIskYok2.ToString & fiyat.ToString & sSubeFiyat2.ToString & sSubeFiyat3.ToString & sSubeFiyat4.ToString & sSubeFiyat5.ToString & sKdvOrani.ToString & sStokMiktari.ToString & sStokMiktari.ToString & sStokMiktari.ToString & sStokMiktari.ToString & sDurum2.ToString & sCARİ.ToString & "0" & sFIRMA.ToString & "000000000000000000000000100000000000" & sAciklamaKodu.ToString & sTanimKodu.ToString & tara.ToString & sRafBilgi.ToString & degeruzunlukkontrol("00B00", 28).ToString())

                            ListeKod2.Items.Add(sUrunKodu)

                            ' Written only when sAlisKdvTipi is set, as the trimmed barcode, a
                            ' comma, the two-character purchase VAT built the same way as
                            ' sKdvOrani, ",0" and then fiyat.
                            If Trim(dr!sAlisKdvTipi.ToString) <> "" Then toptanTxt.WriteLine(Trim(strbarkod) & "," & sayiuzunlukkontrol(Replace(Microsoft.VisualBasic.Left(dr!sAlisKdvTipi, 2), ".", ""), 2, "0") & ",0" & fiyat)
                        End If

                        ' A row is added for every accepted barcode, not only for new codes. SATIR
                        ' takes the sSATIR last assigned, which for a repeated code is the counter
                        ' of the most recent product line written.
                        dr1 = ds_Inter.Tables(0).NewRow
                        dr1("BARKOD") = strbarkod
                        dr1("PLU") = sUrunKodu
                        dr1("SATIR") = sSATIR


                        ' REYON, GRUP and OZELKOD take the last four characters of sSinifKodu5, 6
                        ' and 7; sSinifKodu5 and 6 also fed sCARİ and sFIRMA above, with widths 10
                        ' and 20.
                        Try
                            If Trim(dr!sSinifKodu5.ToString) <> "" Then
                                dr1("REYON") = sayiuzunlukkontrol_deger(Microsoft.VisualBasic.Right(Trim(dr!sSinifKodu5.ToString), 4), 4, "0")
                            Else
                                dr1("REYON") = ""
                            End If
                        Catch ex As Exception
                            dr1("REYON") = ""
                        End Try

                        Try
                            If Trim(dr!sSinifKodu6.ToString) <> "" Then
                                dr1("GRUP") = sayiuzunlukkontrol_deger(Microsoft.VisualBasic.Right(Trim(dr!sSinifKodu6.ToString), 4), 4, "0")
                            Else
                                dr1("GRUP") = ""
                            End If
                        Catch ex As Exception
                            dr1("GRUP") = ""
                        End Try

                        Try
                            If Trim(dr!sSinifKodu7.ToString) <> "" Then
                                dr1("OZELKOD") = sayiuzunlukkontrol_deger(Microsoft.VisualBasic.Right(Trim(dr!sSinifKodu7.ToString), 4), 4, "0")
                            Else
                                dr1("OZELKOD") = ""
                            End If
                        Catch ex As Exception
                            dr1("OZELKOD") = ""
                        End Try
                        ds_Inter.Tables(0).Rows.Add(dr1)
                        dr1 = Nothing
                    End If
                End If

            End If
            temp_satir += 1
        Next

        connection.Close()

        ' Closing all four writers flushes them and releases the staged files before
        ' dosyaolusturWINCOR_IDX runs and before they are copied.
        ab.Close()
        muadiltxt.Close()
        urunidx.Close()
        toptanTxt.Close()

        dosyaolusturWINCOR_IDX(0, sPath, sFile, sDepo, sEk)

        dosyaURUN = New FileInfo(sDosyaURUNTXT)
        dosyaMuadil = New FileInfo(sDosyaMuadilTXT)
        dosyaPLU = New FileInfo(sDosyaMuadilIDX)

        fileReyon = New FileInfo(sDOSYAREYON)
        fileOzelKodTxt = New FileInfo(sDOSYAOZELKOD)
        fileGrupTxt = New FileInfo(sDOSYAGRUP)
        fileToptanTxt = New FileInfo(sDOSYATOPTAN)

        ' Each copy overwrites the target file. TOPTAN.DAT always exists because it was created
        ' above, while REYON, GRUP and OZELKOD.DAT are copied only if already present in the
        ' staging folder.
        If dosyaURUN.Exists Then dosyaURUN.CopyTo(sDosyaURUN, True)
        If dosyaMuadil.Exists Then dosyaMuadil.CopyTo(sDosyaMuadil, True)
        If dosyaPLU.Exists Then dosyaPLU.CopyTo(sDosyaIDX, True)

        If fileReyon.Exists Then fileReyon.CopyTo(sDOSYAREYONTXT, True)
        If fileOzelKodTxt.Exists Then fileOzelKodTxt.CopyTo(sDOSYAOZELKODTXT, True)
        If fileGrupTxt.Exists Then fileGrupTxt.CopyTo(sDOSYAGRUPTXT, True)
        If fileToptanTxt.Exists Then fileToptanTxt.CopyTo(sDOSYATOPTANTXT, True)

        ' The ComboBox was created in code and never placed on a form, so it is disposed of here
        ' explicitly.
        ListeKod2.Items.Clear()
        ListeKod2.Dispose()
        ListeKod2 = Nothing

        DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
    End Sub


End Class
