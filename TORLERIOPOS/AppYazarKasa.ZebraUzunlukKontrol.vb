' Sends the selected stock labels to a Zebra printer by writing and running a batch file, and
' provides fixed-width padding helpers for the label fields. zebra_urunetiket_secili asks for
' confirmation and calls dosyaolustur_zebra_urunetiket. When the shared count sayi is above zero,
' it asks a second time, writes zebra.bat to copy etiket.prn to the given port, and runs it
' hidden. The padding functions turn a value into a column of exact width, either by padding it or
' by cutting it down.
Imports System.IO
Imports Renvaren.CustomKeyboard.CF3
Imports DevExpress.XtraEditors
Partial Public Class AppYazarKasa
    Inherits System.Windows.Forms.Form
    Sub zebra_urunetiket_secili(ByVal miktar As Integer, ByVal port As String, ByVal logo As String)
        Dim cevap As Boolean
        cevap = XtraMessageBox.Show(KeyCode.Sorgu_sDil("Seçili Stokları Barkod Yazıcıya Göndermek İstediğinize Emin misiniz..?", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        If cevap = True Then
            Dim beklet As New TORLERIO_POS.brkdutil.WaitDlgFrm("Zebra Yazıcı Stok Dosyası Oluşturuluyor...")
            dosyaolustur_zebra_urunetiket(miktar, logo)
            beklet.Close()
            dataset1.Tables(0).Dispose()
            dataset1.Tables(0).Clear()
            If sayi > 0 Then
                cevap = XtraMessageBox.Show(KeyCode.Sorgu_sDil("Lütfen..! " & sayi & " Sayfa icin Yazıcıyı Hazırlayıp << EVET >> Tuşuna Basınız...", KeyCode.sDil), KeyCode.Sorgu_sDil("Dikkat", KeyCode.sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                If cevap = True Then
                    Dim strYol As String = yol("c:\Formlar\database\zebra.bat")

                    Dim fileInfo As FileInfo = New FileInfo(strYol)

                    ' File.AppendText adds to any existing file, so the old batch file is deleted
                    ' first. Otherwise earlier commands would run again.
                    If fileInfo.Exists Then
                        fileInfo.Delete()
                    End If

                    ' Removes the characters that cmd.exe treats specially (&, |, <, >, ^, %,
                    ' quote, CR, LF). This keeps the port text as a single argument on the copy
                    ' line and stops it from starting another command.
                    Dim guvenliPort As String = port
                    If guvenliPort IsNot Nothing Then
                        For Each yasakKarakter As Char In "&|<>^%""" & vbCr & vbLf
                            guvenliPort = guvenliPort.Replace(yasakKarakter.ToString(), "")
                        Next
                    End If

                    Dim yaz As StreamWriter
                    yaz = File.AppendText(strYol)
                    yaz.WriteLine("@echo off")
                    yaz.WriteLine("ECHO LUTFEN ISLEMIN BITMESINI BEKLEYINIZ...!")
                    yaz.WriteLine("ECHO Toplam Gonderilecek Urun Sayisi :" & sayi & "")
                    yaz.WriteLine("C:")
                    yaz.WriteLine("cd\database")
                    yaz.WriteLine("copy c:\Formlar\database\etiket.prn " & guvenliPort & " ")
                    yaz.Close()

                    Dim exprocess As New System.Diagnostics.Process
                    exprocess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    exprocess.StartInfo.FileName = strYol
                    Dim beklet1 As New TORLERIO_POS.brkdutil.WaitDlgFrm(sayi & " Urun Yazdiriliyor...")
                    Try

                        ' WaitForExit runs only when baslat returns True. It blocks until the copy
                        ' finishes, which keeps the wait dialog open for the whole print.
                        If baslat(exprocess) Then exprocess.WaitForExit()
                        exprocess.Close()
                    Catch sysex As System.Exception
                        ' A failure to start is reported with the batch path. Execution then
                        ' carries on, so the dialog and process are still closed below.
                        XtraMessageBox.Show("Islem Baslatilamiyor " & exprocess.StartInfo.FileName.ToString())
                    End Try
                    beklet1.Close()
                    exprocess.Dispose()
                    exprocess = Nothing
                End If
            End If
        End If

    End Sub
    Sub inter_program()
    End Sub
    Sub inter_promosyon()
    End Sub
    ''' <summary>
    ''' Replaces Turkish letters with ASCII letters, then right-pads with spaces or truncates to
    ''' exactly uzunluk characters. Example: "Şeker" with "8" becomes "Seker   ". uzunluk is
    ''' converted implicitly, so text that is not a number throws.
    ''' </summary>
    Function degeruzunlukkontrol(ByVal deger As String, ByVal uzunluk As String) As String
        Dim sayac1 As Integer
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
        Dim izinverilenuzunluk As Integer = uzunluk
        Dim gelendegeruzunluk As Integer = Len(deger)
        If Len(deger) < uzunluk Then
            Dim eksikuzunluk As Integer = izinverilenuzunluk - gelendegeruzunluk
            For sayac1 = 1 To eksikuzunluk
                ' Each space goes in at the original end index, so the spaces all land after the
                ' text, the same as appending them.
                deger = deger.Insert(gelendegeruzunluk, " ")
            Next
        Else
            deger = Strings.Left(deger, uzunluk)
        End If
        Return deger
    End Function
    ''' <summary>
    ''' Left-pads with sEkle, or truncates from the right. Example: "42" with "5" gives "00042", and
    ''' "123456" with "5" gives "12345".
    ''' </summary>
    Function sayiuzunlukkontrol(ByVal deger As String, ByVal uzunluk As String, Optional ByVal sEkle As String = "0") As String
        Dim sayac As Integer
        Dim izinverilenuzunluk As Integer = uzunluk
        Dim gelendegeruzunluk As Integer = Len(deger)
        If Len(deger) < uzunluk Then
            Dim eksikuzunluk As Integer = izinverilenuzunluk - gelendegeruzunluk
            For sayac = 1 To eksikuzunluk
                ' The whole sEkle string is inserted on each pass, so a sEkle longer than one
                ' character makes the result longer than uzunluk.
                deger = deger.Insert(0, sEkle)
            Next
        Else
            deger = Strings.Left(deger, uzunluk)
        End If
        Return deger
    End Function
    ''' <summary>
    ''' Pads and truncates in the same way as sayiuzunlukkontrol, but here the caller must always
    ''' supply the pad text.
    ''' </summary>
    Function sayiuzunlukkontrol_deger(ByVal deger As String, ByVal uzunluk As String, ByVal sEkle As String) As String
        Dim sayac As Integer
        Dim izinverilenuzunluk As Integer = uzunluk
        Dim gelendegeruzunluk As Integer = Len(deger)

        If Len(deger) < uzunluk Then
            Dim eksikuzunluk As Integer = izinverilenuzunluk - gelendegeruzunluk
            For sayac = 1 To eksikuzunluk
                deger = deger.Insert(0, sEkle)
            Next
        Else
            deger = Strings.Left(deger, uzunluk)
        End If
        Return deger
    End Function

    ''' <summary>
    ''' Returns sonuc when deger is blank or only whitespace. Otherwise deger is converted
    ''' implicitly to Decimal, so non-numeric text throws.
    ''' </summary>
    Private Function sorgu_sayi(ByVal deger As Object, ByVal sonuc As Long) As Decimal
        If Trim(deger.ToString) = "" Then
            deger = sonuc
        End If
        Return deger
    End Function
End Class
