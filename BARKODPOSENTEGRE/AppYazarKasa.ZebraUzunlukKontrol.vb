' Asks the user to confirm, builds the label print file through dosyaolustur_zebra_urunetiket,
' then writes a batch file that copies that file to the given port and runs it hidden. The batch
' step runs only when the field sayi is above zero after the file is built, and only after a
' second confirmation. The helper functions fit strings to a fixed width: text has Turkish letters
' mapped to ASCII and is padded with spaces on the right, while numbers are padded on the left.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data
Imports System
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports DevExpress.XtraEditors

Partial Class AppYazarKasa
#Region "Metler Toledo Baskula Prt Yazdirma"
    ''' <summary>
    ''' miktar and logo are passed only to the file-building step; port becomes the target of the
    ''' copy line in the batch file.
    ''' </summary>
    Public Sub zebra_urunetiket_secili(ByVal miktar As Integer, ByVal port As String, ByVal logo As String)
        If XtraMessageBox.Show(KeyCode.Sorgu_sDil("Seçili Stokları Barkod Yazıcıya Göndermek İstediğinize Emin misiniz..?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Dim WaitForm12 As New brkdutil.WaitDlgFrm("Zebra Yazıcı Stok Dosyası Oluşturuluyor...")
            dosyaolustur_zebra_urunetiket(miktar, logo)
            WaitForm12.Close()

            ' Clears the first table of dataset1 once the print file has been built.
            dataset1.Tables(0).Dispose()
            dataset1.Tables(0).Clear()
            If sayi > 0 Then
                If XtraMessageBox.Show(KeyCode.Sorgu_sDil("Lütfen..! " & sayi & " Sayfa icin Yazıcıyı Hazırlayıp << EVET >> Tuşuna Basınız...", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim innum1 As String
                    innum1 = "c:\Formlar\database\zebra.bat"
                    Dim _FileInfo As FileInfo = New FileInfo(innum1)
                    ' The old batch file must be deleted first because File.AppendText appends, so
                    ' lines from an earlier run would otherwise stay and run again.
                    If _FileInfo.Exists Then
                        _FileInfo.Delete()
                    End If

                    Dim guvenliPort As String = port
                    If guvenliPort IsNot Nothing Then
                        ' Strips characters that cmd reads as separators, redirection, escapes,
                        ' quotes, variables or line breaks, so port stays one argument of the copy
                        ' line.
                        For Each yasak As String In New String() {"&", "|", "<", ">", "^", """", "%", vbCr, vbLf}
                            guvenliPort = guvenliPort.Replace(yasak, "")
                        Next
                    End If

                    Dim objWriter As System.IO.StreamWriter
                    objWriter = File.AppendText(innum1)
                    objWriter.WriteLine("@echo off")
                    objWriter.WriteLine("ECHO LUTFEN ISLEMIN BITMESINI BEKLEYINIZ...!")
                    objWriter.WriteLine("ECHO Toplam Gonderilecek Urun Sayisi :" & sayi & "")
                    objWriter.WriteLine("C:")
                    objWriter.WriteLine("cd\database")
                    ' The source is a full path, so the earlier drive and folder change does not
                    ' affect which file is copied.
                    objWriter.WriteLine("copy c:\Formlar\database\etiket.prn " & guvenliPort & " ")

                    objWriter.Close()

                    Dim runvb As New System.Diagnostics.Process()
                    runvb.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    runvb.StartInfo.FileName = "c:\Formlar\database\zebra.bat"

                    Dim WaitForm1 As New brkdutil.WaitDlgFrm(sayi & " Urun Yazdiriliyor...")

                    Try
                        runvb.Start()
                        ' WaitForExit blocks this thread until the batch ends, so the wait form
                        ' stays open for the whole copy.
                        runvb.WaitForExit()

                        runvb.Close()
                    Catch ex As Exception
                        Call XtraMessageBox.Show("Islem Baslatilamiyor " & runvb.StartInfo.FileName.ToString)
                    End Try
                    WaitForm1.Close()

                    runvb.Dispose()
                    runvb = Nothing
                End If
            End If
        End If
    End Sub

    Public Sub inter_program()
    End Sub

    Public Sub inter_promosyon()
    End Sub

    ''' <summary>
    ''' Example: "Şeker" with uzunluk "8" becomes "Seker" (length 5), then gets three spaces to give
    ''' "Seker   ". "Çiçekler" with "4" is cut to "Cice". uzunluk must be numeric text, or CInt
    ''' throws.
    ''' </summary>
    Public Function degeruzunlukkontrol(ByVal deger As String, ByVal uzunluk As String) As String
        deger = deger.Replace("İ", "I")
        deger = deger.Replace("Ş", "S")
        deger = deger.Replace("Ç", "C")
        deger = deger.Replace("Ğ", "G")
        deger = deger.Replace("Ü", "U")
        deger = deger.Replace("Ö", "O")
        deger = deger.Replace("ı", "i")
        deger = deger.Replace("ş", "s")
        deger = deger.Replace("ç", "c")
        deger = deger.Replace("ğ", "g")
        deger = deger.Replace("ü", "u")
        deger = deger.Replace("ö", "o")
        Dim verilen, eksik, load As Integer
        verilen = CInt(uzunluk)
        load = Len(deger)
        If Len(deger) < uzunluk Then
            eksik = CInt(verilen - load)
            For A As Integer = 1 To eksik
                deger = deger.Insert(load, " ")
            Next
        Else
            deger = Strings.Left(deger, uzunluk)
        End If
        Return deger
    End Function

    ''' <summary>
    ''' Pads on the left with sEkle, "0" by default, or keeps the leftmost characters. Example: "42"
    ''' with "5" gives "00042", and "123456" with "4" gives "1234". An sEkle longer than one
    ''' character is inserted whole each time, so the result can exceed uzunluk.
    ''' </summary>
    Public Function sayiuzunlukkontrol(ByVal deger As String, ByVal uzunluk As String, Optional ByVal sEkle As String = "0") As String
        Dim verilen, eksik, load As Integer
        verilen = CInt(uzunluk)
        load = Len(deger)
        If Len(deger) < uzunluk Then
            eksik = CInt(verilen - load)
            For A As Integer = 1 To eksik
                deger = deger.Insert(0, sEkle)
            Next
        Else
            deger = Strings.Left(deger, uzunluk)
        End If
        Return deger
    End Function

    ''' <summary>
    ''' Same padding and cutting as sayiuzunlukkontrol, but the caller must always give the fill
    ''' text.
    ''' </summary>
    Public Function sayiuzunlukkontrol_deger(ByVal deger As String, ByVal uzunluk As String, ByVal sEkle As String) As String
        Dim verilen, eksik, load As Integer
        verilen = CInt(uzunluk)
        load = Len(deger)
        If Len(deger) < uzunluk Then
            eksik = CInt(verilen - load)
            For A As Integer = 1 To eksik
                deger = deger.Insert(0, sEkle)
            Next
        Else
            deger = Strings.Left(deger, uzunluk)
        End If
        Return deger
    End Function
    ''' <summary>
    ''' Blank or whitespace-only input is replaced by sonuc before CDec. Non-numeric text makes CDec
    ''' throw, and Nothing makes ToString throw.
    ''' </summary>
    Private Function sorgu_sayi(ByVal deger As Object, ByVal sonuc As Long) As Decimal
        If Trim(deger.ToString) = "" Then deger = sonuc
        Return CDec(deger)
    End Function
#End Region
End Class
