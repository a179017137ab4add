' Exports the customer list to point-of-sale targets in four formats: a fixed-width CARI.DAT with
' two index files, a fixed-width Wincor cari.txt, a comma-separated file, and direct
' insert-or-update into a SambaPos Customers table. Each export pulls its rows from a dataset
' helper (intercariler2, intercariler or ds_BusinessMobile_cariler). It shapes each field through
' degeruzunlukkontrol, sayiuzunlukkontrol or sayiuzunlukkontrol_deger and writes one line or one
' database command per customer. The file exports delete any old output and then open it with
' AppendText, so each run starts from an empty file. The class field sayi serves as a running row
' number starting at 1, and the first two exports also refill the BTBLINTERPOSIDX table through
' the shared connection string.
Imports System
Imports System.Data
Imports System.Math
Imports System.IO
Partial Public Class AppYazarKasa
    Inherits System.Windows.Forms.Form

#Region "ÇAĞRI İÇ YAZARKASALAR"
#Region "intercariler2"
    ''' <summary>
    ''' Builds CARI.DAT and its two index files under the posgenel folder. Order matters:
    ''' BTBLINTERPOSIDX is emptied, then filled with one row per customer while CARI.DAT is written.
    ''' Only after the loop are interbarkodidx and interpluidx called to produce the lines of
    ''' CARIKOD.IDX and CARINO.IDX.
    ''' </summary>
    Private Sub dosyaolusturINTER_cariler2(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Int32)

        Dim sCariKodu, sCariAdres, sCariVergiDairesi, sCariVergiNo As String
        Dim sOzelIskoto As String = ""
        Dim sCariAciklama20 As String = ""
        Dim lCariKodu As String

        Dim sCariVadesi As String = "1"
        Dim sKasaerp As String = ""

        Dim sPath_ As String = ":"

        ' A drive letter such as "D" needs a colon appended, so with sFile "\Kasa" the data path
        ' becomes "D:\Kasa\posgenel\CARI.DAT" before yol; the four \\tsclient shares get no colon,
        ' giving "\\tsclient\D\Kasa\posgenel\CARI.DAT".
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            sPath_ = ""

        End If
        Dim aPath As String = yol("" & sPath & sPath_ & sFile & "\posgenel\CARI.DAT")
        Dim aPath_CARINO As String = yol("" & sPath & sPath_ & sFile & "\posgenel\CARINO.IDX")
        Dim aPath_CARIKOD As String = yol("" & sPath & sPath_ & sFile & "\posgenel\CARIKOD.IDX")

        ' Existing outputs are removed because the writers below open with AppendText, which would
        ' otherwise add this run's lines after the previous run's.
        Dim File As New System.IO.FileInfo(aPath)
        If File.Exists Then
            File.Delete()
        End If

        Dim File_CARINO As New System.IO.FileInfo(aPath_CARINO)
        If File_CARINO.Exists Then
            File_CARINO.Delete()
        End If

        Dim File_CARIKOD As New System.IO.FileInfo(aPath_CARIKOD)
        If File_CARIKOD.Exists Then
            File_CARIKOD.Delete()
        End If


        'CARI.DAT
        Dim objWriter As System.IO.StreamWriter
        objWriter = System.IO.File.AppendText(aPath)

        'CARINO.IDX
        Dim objWriter_CARINO As System.IO.StreamWriter
        objWriter_CARINO = System.IO.File.AppendText(aPath_CARINO)

        'CARIKOD.IDX
        Dim objWriter_CARIKOD As System.IO.StreamWriter
        objWriter_CARIKOD = System.IO.File.AppendText(aPath_CARIKOD)

        ' sayi is a class-level field shared with the other exports; it is reset here and set to 1
        ' just before the loop, so the first customer gets row number 1 in the SATIR column.
        sayi = 0

        'DOSYA OLUSTUR
        Dim db2 As New OleDb.OleDbConnection
        Try
        ' Here connection is the class-level connection string, so the index table lives in the
        ' application's own database.
        db2.ConnectionString = connection
        Dim command2 As New OleDb.OleDbCommand
        command2.CommandTimeout = 0
        command2.Connection = db2
        db2.Open()
        ' The index table is emptied first so that it holds only this run's customers when it is
        ' read back after the loop.
        command2.CommandText = "TRUNCATE TABLE BTBLINTERPOSIDX "
        command2.ExecuteNonQuery()
        db2.Close()
        db2.Open()

        Dim dsicmal As New DataSet
        dsicmal = intercariler2()

        sayi = 1

        Progress.ShowProgress(dsicmal.Tables(0).Rows.Count, Sorgu_sDil("Cari Dosyası Oluşturuluyor...", sDil))


        Dim i As Int32
        i = 0

        For Each row As DataRow In dsicmal.Tables(0).Rows

            sCariKodu = degeruzunlukkontrol(Trim(row.Item("sKodu").ToString), 20)
            sCariAciklama20 = degeruzunlukkontrol(Trim(row("sAciklama")).ToString, 20)
            sCariAdres = degeruzunlukkontrol(Trim(row.Item("sAdres1").ToString), 60)
            sCariVergiDairesi = degeruzunlukkontrol(Trim(row.Item("sVergiDairesi").ToString), 15)
            sCariVergiNo = degeruzunlukkontrol(Trim(row.Item("sVergiNo").ToString), 15)

            sOzelIskoto = sayiuzunlukkontrol(CInt(row.Item("nOzelIskontosu")), 2, "0")

            ' sEhliyetNo carries the payment term: empty gives "1", and a numeric value such as
            ' "30" gives 30, both shaped to width 2 with filler "0". A non-empty, non-numeric
            ' value matches neither branch, so sCariVadesi keeps the previous customer's value, or
            ' its initial "1" for the first customer.
            If Trim(row.Item("sEhliyetNo")) = "" Then
                sCariVadesi = sayiuzunlukkontrol_deger("1", 2, "0")
            ElseIf IsNumeric(row.Item("sEhliyetNo")) Then
                sCariVadesi = sayiuzunlukkontrol_deger(CInt(row.Item("sEhliyetNo")), 2, "0")
            End If

            sKasaerp = degeruzunlukkontrol("C", 20)

            ' The sequence number is the line's position in CARI.DAT; the third customer gets sayi
            ' 3 here, shaped to width 6 with filler "0".
            Dim ssiranox As String = sayiuzunlukkontrol(sayi, 6, "0")
            Dim nox As String = ""
            lCariKodu = Trim(row("nFirmaID"))

            nox = sayiuzunlukkontrol(lCariKodu, 6, "0")

            ' Record layout, in order: the literal 1, firm ID (width 6, "0" filler), code (20),
            ' name (20), address (60), tax office (15), tax number (15), special discount (2),
            ' payment term (2), and "C" shaped to width 20. The fields are joined with no
            ' separator, so position alone marks each field.
            objWriter.WriteLine("" & 1 & "" & nox & "" & sCariKodu & "" & sCariAciklama20 & "" & sCariAdres & "" & sCariVergiDairesi & "" & sCariVergiNo & "" & sOzelIskoto & "" & sCariVadesi & "" & sKasaerp)


            ' The isolation setting is sent in the same batch as the insert. OleDb binds "?"
            ' markers by position, not by name, so the three AddWithValue calls must stay in
            ' BARKOD, PLU, SATIR order.
            command2.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO  BTBLINTERPOSIDX (BARKOD, PLU, SATIR) VALUES     (?, ?, ?)"
            command2.Parameters.Clear()
            command2.Parameters.AddWithValue("@BARKOD", sCariKodu)
            command2.Parameters.AddWithValue("@PLU", lCariKodu)
            command2.Parameters.AddWithValue("@SATIR", ssiranox)
            command2.ExecuteNonQuery()


            sayi += 1
            i += 1

        Next
        db2.Close()

        ' CARI.DAT is closed before the index queries run. The Finally block closes all three
        ' writers and the connection so they are released even when a query or write throws.
        objWriter.Close()


        Progress.HideProgress()


        dsicmal = interbarkodidx()


        Dim o As Object
        Dim oo As Object


        For Each row As DataRow In dsicmal.Tables(0).Rows

            o = row(0)
            oo = row(1)

            ' Each CARIKOD.IDX line joins the first two columns of a result row with a single
            ' space.
            objWriter_CARIKOD.WriteLine(o & " " & oo)

        Next
        objWriter_CARIKOD.Close()



        dsicmal = interpluidx()



        For Each row As DataRow In dsicmal.Tables(0).Rows

            o = row(0)
            oo = row(1)

            ' Each CARINO.IDX line joins the same two columns with no separator, unlike
            ' CARIKOD.IDX.
            objWriter_CARINO.WriteLine(o & oo)

        Next
        Finally
        objWriter_CARINO.Close()
        objWriter_CARIKOD.Close()
        objWriter.Close()
        db2.Close()
        End Try

    End Sub
#End Region

#Region "wincor_cariler"
    ''' <summary>
    ''' Writes one fixed-width cari.txt under WNPOS, in the folder named by the class field sDepo
    ''' rather than by a parameter. It refills BTBLINTERPOSIDX the same way as the CARI.DAT export
    ''' but writes no index files from it.
    ''' </summary>
    Private Sub dosyaolusturWincor_cariler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Int32, ByVal sKasa As String)

        Dim sCariAciklama, sCariAdres, sCariVergiDairesi, sCariVergiNo As String
        Dim sOzelIskoto As String = ""
        Dim sCariKodu As String
        Dim lCariKodu As String
        Dim sCariVadesi As String = "1"
        Dim sKasaerp As String = ""
        Dim sBosluk As String = degeruzunlukkontrol(" ", 40)

        Dim sPath_ As String = ":"

        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            sPath_ = ""

        End If
        Dim aPath As String = yol("" & sPath & sPath_ & sFile & "\WNPOS\" & sDepo & "\cari.txt")

        Dim File As New System.IO.FileInfo(aPath)
        If File.Exists Then
            File.Delete()
        End If

        'cari.txt
        Dim objWriter As System.IO.StreamWriter
        objWriter = System.IO.File.AppendText(aPath)


        sayi = 0


        'DOSYA OLUSTUR
        Dim db2 As New OleDb.OleDbConnection
        Try
        db2.ConnectionString = connection
        Dim command2 As New OleDb.OleDbCommand
        command2.CommandTimeout = 0
        command2.Connection = db2
        db2.Open()
        command2.CommandText = "TRUNCATE TABLE BTBLINTERPOSIDX "
        command2.ExecuteNonQuery()
        db2.Close()
        db2.Open()

        Dim dsicmal As New DataSet
        dsicmal = intercariler()

        sayi = 1
        Progress.ShowProgress(dsicmal.Tables(0).Rows.Count, Sorgu_sDil("Cari Dosyası Oluşturuluyor...", sDil))
        Dim i As Int32
        i = 0

        For Each row As DataRow In dsicmal.Tables(0).Rows

            ' Field widths differ from CARI.DAT: code and name take 40, address 100, tax office 20
            ' and tax number 15.
            sCariKodu = degeruzunlukkontrol(Trim(row.Item("sKodu").ToString), 40)
            sCariAciklama = degeruzunlukkontrol(Trim(row("sAciklama")).ToString, 40)
            sCariAdres = degeruzunlukkontrol(Trim(row.Item("sAdres1").ToString), 100)
            sCariVergiDairesi = degeruzunlukkontrol(Trim(row.Item("sVergiDairesi").ToString), 20)
            sCariVergiNo = degeruzunlukkontrol(Trim(row.Item("sVergiNo").ToString), 15)

            sOzelIskoto = sayiuzunlukkontrol(CInt(row.Item("nOzelIskontosu")), 2, "0")

            If Trim(row.Item("sEhliyetNo")) = "" Then
                sCariVadesi = sayiuzunlukkontrol_deger("1", 2, "0")
            ElseIf IsNumeric(row.Item("sEhliyetNo")) Then
                sCariVadesi = sayiuzunlukkontrol_deger(CInt(row.Item("sEhliyetNo")), 2, "0")
            End If

            sKasaerp = degeruzunlukkontrol("C", 20)

            Dim ssiranox As String = sayiuzunlukkontrol(sayi, 6, "0")
            Dim nox As String = ""
            lCariKodu = Trim(row("nFirmaID"))

            ' Unlike the CARI.DAT export, the firm ID goes through degeruzunlukkontrol with width
            ' 20 instead of the numeric shaping with "0" filler.
            nox = degeruzunlukkontrol(lCariKodu, 20)

            ' Each line starts with "A", followed by firm ID, name, address, tax office, tax
            ' number, code and discount, then a fixed trailing block that is the same for every
            ' customer.
            objWriter.WriteLine("A" & nox & "" & sCariAciklama & "" & sCariAdres & "" & sCariVergiDairesi & "" & sCariVergiNo & "" & sCariKodu & "" & sOzelIskoto & "" & "000000000000000          0000000000000000000000000000000000000                                        00/00/000000/00/000000/00/0000                              ")


            command2.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO  BTBLINTERPOSIDX (BARKOD, PLU, SATIR) VALUES     (?, ?, ?)"
            command2.Parameters.Clear()
            command2.Parameters.AddWithValue("@BARKOD", sCariKodu)
            command2.Parameters.AddWithValue("@PLU", lCariKodu)
            command2.Parameters.AddWithValue("@SATIR", ssiranox)
            command2.ExecuteNonQuery()


            sayi += 1
            i += 1

        Next
        Finally
        ' The connection and writer are closed on both normal and failed runs; the progress window
        ' is hidden only after this block completes.
        db2.Close()

        objWriter.Close()
        End Try


        Progress.HideProgress()
    End Sub
#End Region

#Region "BusinessMobile_cariler"
    ''' <summary>
    ''' Writes a comma-separated customer file at the path built from sPath and sFile alone, with no
    ''' subfolder added. Each line holds the code (width 20), the name (width 60) and the balance
    ''' shaped to width 10 with space filler. No database table is touched and no progress window is
    ''' shown.
    ''' </summary>
    Private Sub dosyaolustur_BusinessMobile_cariler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Int32)

        Dim lCariKodu As String = ""
        Dim sCariAciklama As String = ""
        Dim sNot As String = ""
        Dim sPath2 As String = ":"
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then sPath2 = ""
        Dim aPath As String = yol("" & sPath & sPath2 & sFile)
        Dim File As New System.IO.FileInfo(aPath)
        If File.Exists Then
            File.Delete()
        End If
        Dim objWriter As System.IO.StreamWriter
        objWriter = System.IO.File.AppendText(aPath)

        sayi = 0

        Dim dsicmal As New DataSet
        dsicmal = ds_BusinessMobile_cariler()

        sayi = 1
        For Each row As DataRow In dsicmal.Tables(0).Rows


            lCariKodu = degeruzunlukkontrol(Trim(row("sKodu").ToString), 20)
            sCariAciklama = degeruzunlukkontrol(Trim(row("sAciklama")).ToString, 60)
            ' Removing commas keeps the balance from splitting the comma-separated line: the
            ' invariant "1,234.50" is written as "1234.50" in any culture.
            sNot = sayiuzunlukkontrol_deger(sorgu_sayi(row("lBakiye"), 0L).ToString("#,##0.00", Globalization.CultureInfo.InvariantCulture).Replace(",", ""), 10, " ")


            ' The commas are the only field boundaries, which is why the balance keeps its decimal
            ' point but loses its thousands separators.
            objWriter.WriteLine("" & lCariKodu & "," & sCariAciklama & "," & sNot & "")

            sayi += 1

        Next

        objWriter.Close()


    End Sub
#End Region

#Region "SambaPos_musteriler"

    ''' <summary>
    ''' Pushes customers straight into a SambaPos Customers table instead of writing a file. The
    ''' local variable named connection hides the class-level connection string inside this method,
    ''' so every command here goes to the SambaData2 catalog.
    ''' </summary>
    Private Sub dosyaolustur_SambaPos_musteriler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Int32, ByVal sKasa As String)

        Dim lCariKodu As String = ""
        Dim sCariAciklama20 As String = ""
        Dim sCariAdres As String = ""
        Dim sCariVadesi As String = "1"
        Dim sKasaerp As String = ""
        Dim sCariVergiDairesi As String = ""
        Dim sCariVergiNo As String = ""
        Dim sCariKodu As String = ""
        Dim sOzelIskoto As String = ""
        Dim sPath_ As String = ":"

        Dim ds As New DataSet
        ds = intercariler()
        sayi = 1
        Progress.ShowProgress(ds.Tables(0).Rows.Count, Sorgu_sDil("SambaPos Müşteri Dosyası Oluşturuluyor...", sDil))

        Dim command As New OleDb.OleDbCommand
        Dim connection As New OleDb.OleDbConnection
        ' sFile is spliced into the connection string as extra settings, not used as a file name.
        connection.ConnectionString = "Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=SambaData2;" & sFile & ";Current Language=Türkçe;Application Name=SambaPos"
        command.Connection = connection
        Dim i As Int32
        i = 0

        Try
        For Each row As DataRow In ds.Tables(0).Rows

            sCariKodu = degeruzunlukkontrol(Trim(row.Item("sKodu").ToString), 20)
            sCariAciklama20 = degeruzunlukkontrol(Trim(row("sAciklama")).ToString, 20)
            sCariAdres = degeruzunlukkontrol(Trim(row.Item("sAdres1").ToString), 60)
            sCariVergiDairesi = degeruzunlukkontrol(Trim(row.Item("sVergiDairesi").ToString), 15)
            sCariVergiNo = degeruzunlukkontrol(Trim(row.Item("sVergiNo").ToString), 15)

            sOzelIskoto = sayiuzunlukkontrol(CInt(row.Item("nOzelIskontosu")), 2, "0")

            If Trim(row.Item("sEhliyetNo")) = "" Then
                sCariVadesi = sayiuzunlukkontrol_deger("1", 2, "0")
            ElseIf IsNumeric(row.Item("sEhliyetNo")) Then
                sCariVadesi = sayiuzunlukkontrol_deger(CInt(row.Item("sEhliyetNo")), 2, "0")
            End If

            ' An empty home phone is replaced with "212" in the in-memory row before it is sent as
            ' PhoneNumber.
            If Trim(row.Item("sEvTelefonu")) = "" Then
                row.Item("sEvTelefonu") = "212"
            End If

            sKasaerp = degeruzunlukkontrol("C", 20)
            Dim Id As Int32
            Dim ssiranox As String = sayiuzunlukkontrol(sayi, 6, "0")
            Dim nox As String = ""
            lCariKodu = Trim(row("nFirmaID"))

            nox = sayiuzunlukkontrol(lCariKodu, 6, "0")
            ' The connection opens on the first row and stays open for the rest of the loop until
            ' the Finally block closes it.
            If connection.State = ConnectionState.Closed Then
                connection.Open()
            End If
            Id = 0

            ' The count decides the action: 0 inserts a new customer, 1 updates the existing one,
            ' and any other count leaves the row untouched.
            command.CommandText = "Select ISNULL(COUNT(*),0) from Customers Where Id = ?"
            command.Parameters.Clear()
            command.Parameters.AddWithValue("@Id", row("nFirmaID"))
            Id = Convert.ToInt16(command.ExecuteScalar())
            If Id = 0 Then
                'Kayıt çağrılmak isteniyorsa...
                command.CommandText = "SET IDENTITY_INSERT  Customers ON INSERT INTO Customers                       (Id, Name, GroupCode, PhoneNumber, Address, Note, AccountOpeningDate, InternalAccount) VALUES     (?, ?, NULL, ?, ?, ?, ?, 0)"
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@Id", row("nFirmaId"))
                command.Parameters.AddWithValue("@Name", row("sAciklama").ToString)
                command.Parameters.AddWithValue("@PhoneNumber", row("sEvTelefonu").ToString)
                command.Parameters.AddWithValue("@Address", row("sAdres1").ToString)
                command.Parameters.AddWithValue("@Note", row("sAciklama1").ToString)
                command.Parameters.AddWithValue("@AccountOpeningDate", "" & row("dteKayitTarihi"))
                command.ExecuteNonQuery()
            ElseIf Id = 1 Then
                'Kayıt düzeltilmek isteniyorsa...
                command.CommandText = "Update Customers set Name = ?,PhoneNumber = ?,Address = ? Where Id = ?"
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@Name", row("sAciklama").ToString)
                command.Parameters.AddWithValue("@PhoneNumber", row("sEvTelefonu").ToString)
                command.Parameters.AddWithValue("@Address", row("sAdres1").ToString)
                command.Parameters.AddWithValue("@Id", row("nFirmaID"))
                command.ExecuteNonQuery()
            End If

            sayi += 1
            i += 1
            ' The progress bar advances once per customer and shows the current customer's code
            ' and name.
            Progress.Progress(i, Sorgu_sDil("Kodu:", sDil) & row("sKodu").ToString & vbTab & Sorgu_sDil("Adı:", sDil) & row("sAciklama").ToString)
        Next
        Finally
        connection.Close()
        End Try
        Progress.HideProgress()
    End Sub
#End Region

#End Region


End Class
