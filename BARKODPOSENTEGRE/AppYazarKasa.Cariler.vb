' Exports customer records from the program's database to several point-of-sale targets, as files
' or as rows in another database. Each method builds a destination from a drive or share path plus
' a folder or file part, then walks a customer DataSet row by row. Fields are trimmed and brought
' to fixed widths, and one record is written per customer. The INTER and Wincor exports also
' refill BTBLINTERPOSIDX with one row per customer, and the INTER export then writes two index
' files from interbarkodidx and interpluidx. All four use the class field sayi as a running row
' counter, set to 1 before the first row.
Imports System.IO
Imports System.IO.File

Imports DevExpress.XtraEditors

Imports System.Management
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.OleDb.OleDbParameter
Imports System.Drawing.Printing
Imports System.String
Imports System.IO.Ports

Imports System.Runtime.InteropServices
Imports System.Net.Sockets

Partial Public Class AppYazarKasa
    'Firmalara Görä Cari dosyası oluşturuyorlar 

    Private Sub dosyaolusturINTER_cariler2(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer)
        ' Writes CARI.DAT with one fixed-width record per customer from intercariler2 and fills
        ' BTBLINTERPOSIDX in the same loop. Afterwards it writes CARINO.IDX from interpluidx and
        ' CARIKOD.IDX from interbarkodidx.
        Dim enText = ""
        Dim enText1 = ""
        Dim enText2 = ""
        Dim ehliyetno = "1"
        Dim sOzelIskontosu = ""
        Dim sayi2 = ""
        Dim sKodu = ""
        Dim sAciklama = ""
        Dim sAdres1 = ""
        Dim sVergiDairesi = ""
        Dim sVergiNo = ""
        Dim sayi5 = ""
        Dim myName As String
        Dim enText3 = ""
        Dim ayrac = ":"

        Dim sayi1 = ""

        ' Drive letters are joined to the rest with a colon, but the listed Remote Desktop client
        ' shares are joined without one. With sFile "\POS", "C" gives C:\POS\posgenel\CARI.DAT and
        ' "\\tsclient\C" gives \\tsclient\C\POS\posgenel\CARI.DAT.
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            ayrac = ""
        End If

        myName = "" + sPath + ayrac + sFile + "\posgenel\CARI.DAT"
        Dim ofad As String = "" + sPath + ayrac + sFile + "\posgenel\CARINO.IDX"
        Dim ofad1 As String = "" + sPath + ayrac + sFile + "\posgenel\CARIKOD.IDX"
        ' The three output files are deleted first because File.AppendText would otherwise add the
        ' new records after the old content.
        Dim sFileInfo As New System.IO.FileInfo(myName)
        If sFileInfo.Exists Then
            sFileInfo.Delete()
        End If
        Dim sFileInfo2 As New System.IO.FileInfo(ofad)
        If sFileInfo2.Exists Then
            sFileInfo2.Delete()
        End If
        Dim sFileInfo3 As New System.IO.FileInfo(ofad1)
        If sFileInfo3.Exists Then
            sFileInfo3.Delete()
        End If
        ' All three writers are opened before any database work, so the Finally block can close
        ' each of them if the export fails part way.
        Dim sw As IO.StreamWriter = File.AppendText(myName)
        Dim sw1 As IO.StreamWriter = File.AppendText(ofad)
        Dim sw2 As IO.StreamWriter = File.AppendText(ofad1)

        Dim FirmaID = ""
        Dim kod = ""
        ' sayi is a class field, not a local; it numbers the records from 1, and that number is
        ' stored as SATIR for each row.
        sayi = 0
        Dim bssorgu As OleDbCommand
        Dim conn As New OleDbConnection
        Try
        conn.ConnectionString = connection
        bssorgu = New OleDbCommand
        ' A timeout of 0 lets the truncate and the per-row inserts run without a time limit.
        bssorgu.CommandTimeout = 0
        bssorgu.Connection = conn
        conn.Open()
        ' The index table is emptied before the loop, so after the loop it holds exactly one row
        ' per record written in this run.
        bssorgu.CommandText = "TRUNCATE TABLE BTBLINTERPOSIDX "
        bssorgu.ExecuteNonQuery()
        conn.Close()
        conn.Open()
        Dim ds = New DataSet

        ds = intercariler2()

        sayi = 1

        Progress.ShowProgress(ds.Tables(0).Rows.Count, Sorgu_sDil("Cari Dosyası Oluşturuluyor...", sDil))
        Dim maxSayac = 0
        For Each DR As DataRow In ds.Tables(0).Rows
            ' Each text field is trimmed and brought to a fixed width by degeruzunlukkontrol, so
            ' the records share column positions. Numeric fields use sayiuzunlukkontrol with "0"
            ' as the fill character.
            sKodu = degeruzunlukkontrol(Trim(DR("sKodu").ToString), "" & 20 & "")
            sAciklama = degeruzunlukkontrol(Trim(DR("sAciklama")).ToString, "" & 20 & "")
            sAdres1 = degeruzunlukkontrol(Trim(DR("sAdres1").ToString), "" & 60 & "")
            sVergiDairesi = degeruzunlukkontrol(Trim(DR("sVergiDairesi").ToString), "" & 15 & "")
            sVergiNo = degeruzunlukkontrol(Trim(DR("sVergiNo").ToString), "" & 15 & "")
            ' CInt throws on a null or non-numeric nOzelIskontosu, which ends the export through
            ' the Finally block.
            sayi2 = sayiuzunlukkontrol(CInt(DR("nOzelIskontosu")), "" & 2 & "", "0")
            ' A value that is empty or not numeric gets the same default as an empty one.
            If Trim(DR("sEhliyetNo")) = "" OrElse Not IsNumeric(DR("sEhliyetNo")) Then
                ehliyetno = sayiuzunlukkontrol_deger("1", "" & 2 & "", "0")
            Else
                If IsNumeric(DR("sEhliyetNo")) Then
                    ehliyetno = sayiuzunlukkontrol_deger(CInt(DR("sEhliyetNo")), "" & 2 & "", "0")
                End If
            End If
            enText3 = degeruzunlukkontrol("C", "" & 20 & "")
            ' sayi5 is this record's row number in CARI.DAT, brought to six characters with "0".
            sayi5 = sayiuzunlukkontrol(sayi, "" & 6 & "", "0")
            Dim enText4 = ""
            kod = ""
            FirmaID = Trim(DR("nFirmaID"))
            ' The firm ID is padded to six characters for the file, but the trimmed unpadded value
            ' goes into the PLU column.
            enText4 = sayiuzunlukkontrol(FirmaID, "" & 6 & "", "0")
            ' Field widths in order: record type "1", firm ID 6, code 20, name 20, address 60, tax
            ' office 15, tax number 15, discount 2, sEhliyetNo 2, "C" 20.
            sw.WriteLine("" & 1 & "" & enText4 & "" & sKodu & "" & sAciklama & "" & sAdres1 & "" & sVergiDairesi & "" & sVergiNo & "" & sayi2 & "" & ehliyetno & "" & enText3)

            ' OLE DB matches ? markers by position, not by parameter name, so the parameters must
            ' be added in the order BARKOD, PLU, SATIR. BARKOD receives the padded 20-character
            ' code.
            bssorgu.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO  BTBLINTERPOSIDX (BARKOD, PLU, SATIR) VALUES     (?,?,?)"
            bssorgu.Parameters.Clear()
            bssorgu.Parameters.AddWithValue("@BARKOD", sKodu)
            bssorgu.Parameters.AddWithValue("@PLU", FirmaID)
            bssorgu.Parameters.AddWithValue("@SATIR", sayi5)
            bssorgu.ExecuteNonQuery()

            sayi = sayi + 1
            maxSayac = maxSayac + 1
        Next
        conn.Close()
        sw.Close()
        Progress.HideProgress()
        ' CARIKOD.IDX gets one line per interbarkodidx row: the first column, a space, then the
        ' second column.
        ds = interbarkodidx()
        Dim aa
        Dim bb
        For Each DR1 As DataRow In ds.Tables(0).Rows
            aa = DR1(0)
            bb = DR1(1)
            sw2.WriteLine(aa & " " & bb)

        Next
        sw2.Close()
        ' CARINO.IDX gets the first two columns of each interpluidx row joined with no separator.
        ds = interpluidx()
        Dim a
        Dim b
        For Each DR As DataRow In ds.Tables(0).Rows
            a = DR(0)
            b = DR(1)
            sw1.WriteLine(a & b)
        Next
        sw1.Close()
        Finally
            ' A second Close on a StreamWriter or OleDbConnection does nothing. These calls
            ' therefore only matter when an exception skipped the normal closes above.
            sw.Close()
            sw1.Close()
            sw2.Close()
            conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes cari.txt under WNPOS and the class field sDepo, with one record per customer from
    ''' intercariler, each starting with "A". It refills BTBLINTERPOSIDX as the INTER export does
    ''' but writes no index files.
    ''' </summary>
    Private Sub dosyaolusturWincor_cariler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer, sKasa As String)
        Dim enText = ""
        Dim enText1 = ""
        Dim enText2 = ""
        Dim ehliyetno As String = 1
        Dim sOzelIskontosu = ""
        Dim sayi2 = ""
        Dim sKodu = ""
        Dim sAciklama = ""
        Dim sAdres1 = ""
        Dim sVergiDairesi = ""
        Dim sVergiNo = ""
        Dim sayi5 = ""
        Dim syBoslukCari = "1"
        Dim syBarkod = " "
        Dim enText3 = ""
        Dim syBarkodOzelgün = degeruzunlukkontrol(" ", "" & 40 & "")
        Dim ayrac = ":"
        Dim myName As String

        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            ayrac = ""
        End If

        ' With sPath "C", sFile "\POS" and sDepo "1", the file is C:\POS\WNPOS\1\cari.txt.
        myName = "" + sPath + ayrac + sFile + "\WNPOS\" & sDepo & "\cari.txt"
        Dim sFileInfo As New System.IO.FileInfo(myName)
        If sFileInfo.Exists Then
            sFileInfo.Delete()
        End If
        Dim sw As IO.StreamWriter = File.AppendText(myName)

        Dim FirmaID = ""
        Dim kod = ""
        sayi = 0
        Dim bssorgu As OleDbCommand
        Dim conn As New OleDbConnection
        Try
        conn.ConnectionString = connection
        bssorgu = New OleDbCommand
        bssorgu.CommandTimeout = 0
        bssorgu.Connection = conn
        conn.Open()
        bssorgu.CommandText = "TRUNCATE TABLE BTBLINTERPOSIDX "
        bssorgu.ExecuteNonQuery()
        conn.Close()
        conn.Open()
        Dim ds = New DataSet

        ds = intercariler()

        sayi = 1

        Progress.ShowProgress(ds.Tables(0).Rows.Count, Sorgu_sDil("Cari Dosyası Oluşturuluyor...", sDil))
        Dim maxSayac = 0
        For Each DR As DataRow In ds.Tables(0).Rows
            ' Widths here are wider than in CARI.DAT: code 40, name 40, address 100, tax office
            ' 20, tax number 15.
            sKodu = degeruzunlukkontrol(Trim(DR("sKodu").ToString), "" & 40 & "")
            sAciklama = degeruzunlukkontrol(Trim(DR("sAciklama")).ToString, "" & 40 & "")
            sAdres1 = degeruzunlukkontrol(Trim(DR("sAdres1").ToString), "" & 100 & "")
            sVergiDairesi = degeruzunlukkontrol(Trim(DR("sVergiDairesi").ToString), "" & 20 & "")
            sVergiNo = degeruzunlukkontrol(Trim(DR("sVergiNo").ToString), "" & 15 & "")
            sayi2 = sayiuzunlukkontrol(CInt(DR("nOzelIskontosu")), "" & 2 & "", "0")
            If Trim(DR("sEhliyetNo")) = "" Then
                ehliyetno = sayiuzunlukkontrol_deger("1", "" & 2 & "", "0")
            Else
                If IsNumeric(DR("sEhliyetNo")) Then
                    ehliyetno = sayiuzunlukkontrol_deger(CInt(DR("sEhliyetNo")), "" & 2 & "", "0")
                End If
            End If
            enText3 = degeruzunlukkontrol("C", "" & 20 & "")
            sayi5 = sayiuzunlukkontrol(sayi, "" & 6 & "", "0")
            Dim enText4 = ""
            kod = ""
            FirmaID = Trim(DR("nFirmaID"))
            ' The firm ID is padded as text to 20 characters, not to six digits as in CARI.DAT.
            enText4 = degeruzunlukkontrol(FirmaID, "" & 20 & "")
            ' Layout: "A", firm ID 20, name 40, address 100, tax office 20, tax number 15, code 40
            ' and discount 2. A constant tail of zero-filled and blank fields follows, including
            ' three 00/00/0000 placeholders.
            sw.WriteLine("" & "A" & enText4 & "" & sAciklama & "" & sAdres1 & "" & sVergiDairesi & "" & sVergiNo & "" & sKodu & "" & sayi2 & "" & "000000000000000          0000000000000000000000000000000000000                                        00/00/000000/00/000000/00/0000                              ")

            ' Both this export and the INTER export truncate and refill the same table, so
            ' whichever runs last leaves only its own rows.
            bssorgu.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO  BTBLINTERPOSIDX (BARKOD, PLU, SATIR) VALUES     (?,?,?)"
            bssorgu.Parameters.Clear()
            bssorgu.Parameters.AddWithValue("@BARKOD", sKodu)
            bssorgu.Parameters.AddWithValue("@PLU", FirmaID)
            bssorgu.Parameters.AddWithValue("@SATIR", sayi5)
            bssorgu.ExecuteNonQuery()

            sayi = sayi + 1
            maxSayac = maxSayac + 1
        Next
        conn.Close()
        sw.Close()

        Progress.HideProgress()
        Finally
            sw.Close()
            conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one comma-separated line per customer from ds_BusinessMobile_cariler: code padded to
    ''' 20, name padded to 60, then the balance. Here sFile is the whole rest of the path, not a
    ''' folder under which fixed file names are added.
    ''' </summary>
    Private Sub dosyaolustur_BusinessMobile_cariler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer)
        Dim sKodu = ""
        Dim sAciklama = ""
        Dim lBakiye = ""
        Dim myName As String
        Dim ayrac = ":"
        If sPath = "\\tsclient\C" Or sPath = "\\tsclient\D" Or sPath = "\\tsclient\E" Or sPath = "\\tsclient\F" Then
            ayrac = ""
        End If
        ' With sPath "C" and sFile "\POS\cari.txt", the output is C:\POS\cari.txt, which is
        ' deleted and rewritten.
        myName = "" + sPath + ayrac + sFile
        Dim sFileInfo As New System.IO.FileInfo(myName)
        If sFileInfo.Exists Then
            sFileInfo.Delete()
        End If
        Dim sw As IO.StreamWriter = File.AppendText(myName)
        sayi = 0
        Dim ds = New DataSet
        ds = ds_BusinessMobile_cariler()
        sayi = 1
        For Each DR As DataRow In ds.Tables(0).Rows
            sKodu = degeruzunlukkontrol(Trim(DR("sKodu").ToString), "" & 20 & "")
            sAciklama = degeruzunlukkontrol(Trim(DR("sAciklama")).ToString, "" & 60 & "")
            ' The balance is formatted with a point as decimal separator and no group separator,
            ' so it cannot add fields to the comma-separated line.
            lBakiye = sayiuzunlukkontrol_deger(sorgu_sayi(DR("lBakiye"), 0).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture), "" & 10 & "", " ")

            ' A balance of 1234.5 appears as 1234.50, filled with spaces to width 10 in the last
            ' field.
            sw.WriteLine("" & sKodu & "," & "" & sAciklama & "," & "" & lBakiye & "")
            sayi = sayi + 1
        Next
        sw.Close()

    End Sub
    ''' <summary>
    ''' Copies customers from intercariler into the Customers table of the SambaData2 database. A
    ''' customer whose Id is missing is inserted, and one found exactly once has its name, phone and
    ''' address updated. No file is written.
    ''' </summary>
    Private Sub dosyaolustur_SambaPos_musteriler(ByVal sPath As String, ByVal sFile As String, ByVal sFiyattipi As Integer, sKasa As String)
        Dim enText = ""
        Dim enText1 = ""
        Dim enText2 = ""
        Dim ehliyetno As String = 1
        Dim sOzelIskontosu = ""
        Dim sayi2 = ""
        Dim sKodu = ""
        Dim sAciklama = ""
        Dim sAdres1 = ""
        Dim sVergiDairesi = ""
        Dim sVergiNo = ""
        Dim sayi5 = ""
        Dim enText3 = ""
        Dim sayi1 = ""
        Dim FirmaID = ""
        Dim ds = New DataSet
        ds = intercariler()
        sayi = 1

        Progress.ShowProgress(ds.Tables(0).Rows.Count, Sorgu_sDil("SambaPos Müşteri Dosyası Oluşturuluyor...", sDil))

        Dim kod = ""

        Dim cmd As OleDbCommand
        Dim Connection1 As OleDbConnection
        cmd = New OleDbCommand
        Connection1 = New OleDbConnection

        ' sFile is placed after the catalog, so it has to supply the remaining connection-string
        ' keys, for example the Data Source. The connection logs in with the current Windows
        ' account.
        Connection1.ConnectionString = "Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=SambaData2;" + sFile + ";Current Language=Türkçe;Application Name=SambaPos"
        cmd.Connection = Connection1
        Dim maxSayac = 0
        Try
        For Each DR As DataRow In ds.Tables(0).Rows
            ' These padded values are built as in the INTER export, but the SQL below sends the
            ' raw DataRow values.
            sKodu = degeruzunlukkontrol(Trim(DR("sKodu").ToString), "" & 20 & "")
            sAciklama = degeruzunlukkontrol(Trim(DR("sAciklama")).ToString, "" & 20 & "")
            sAdres1 = degeruzunlukkontrol(Trim(DR("sAdres1").ToString), "" & 60 & "")
            sVergiDairesi = degeruzunlukkontrol(Trim(DR("sVergiDairesi").ToString), "" & 15 & "")
            sVergiNo = degeruzunlukkontrol(Trim(DR("sVergiNo").ToString), "" & 15 & "")
            sayi2 = sayiuzunlukkontrol(CInt(DR("nOzelIskontosu")), "" & 2 & "", "0")
            If Trim(DR("sEhliyetNo")) = "" Then
                ehliyetno = sayiuzunlukkontrol_deger("1", "" & 2 & "", "0")
            Else
                If IsNumeric(DR("sEhliyetNo")) Then
                    ehliyetno = sayiuzunlukkontrol_deger(CInt(DR("sEhliyetNo")), "" & 2 & "", "0")
                End If
            End If
            ' An empty home phone is replaced by "212" in the DataRow itself, so both the insert
            ' and the update send that value.
            If Trim(DR("sEvTelefonu")) = "" Then
                DR("sEvTelefonu") = "212"
            End If
            enText3 = degeruzunlukkontrol("C", "" & 20 & "")
            sayi5 = sayiuzunlukkontrol(sayi, "" & 6 & "", "0")
            Dim enText4 = ""
            kod = ""
            FirmaID = Trim(DR("nFirmaID"))
            enText4 = sayiuzunlukkontrol(FirmaID, "" & 6 & "", "0")
            ' The connection is opened on the first row and stays open for the rest of the loop.
            If Connection1.State = System.Data.ConnectionState.Closed Then
                Connection1.Open()
            End If
            Dim musterisayisi = 0
            ' Customer Ids are matched against nFirmaID. A count of 0 inserts, 1 updates, and any
            ' other count leaves the customer untouched.
            cmd.CommandText = "Select ISNULL(COUNT(*),0) from Customers Where Id = ?"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@Id", "" & DR("nFirmaID"))
            musterisayisi = Convert.ToInt16(cmd.ExecuteScalar)
            If musterisayisi = 0 Then
                ' IDENTITY_INSERT is switched on in the same batch so the identity column accepts
                ' the explicit Id from nFirmaId. The address comes from sAdres and the note from
                ' sAciklama1. Every value is sent as a string, so dteKayitTarihi reaches the
                ' server as text.
                cmd.CommandText = "SET IDENTITY_INSERT  Customers ON INSERT INTO Customers                       (Id, Name, GroupCode, PhoneNumber, Address, Note, AccountOpeningDate, InternalAccount) VALUES     (?, ?, NULL, ?, ?, ?, ?, 0)"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Id", "" & DR("nFirmaId"))
                cmd.Parameters.AddWithValue("@Name", "" & DR("sAciklama"))
                cmd.Parameters.AddWithValue("@PhoneNumber", "" & DR("sEvTelefonu"))
                cmd.Parameters.AddWithValue("@Address", "" & DR("sAdres"))
                cmd.Parameters.AddWithValue("@Note", "" & DR("sAciklama1"))
                cmd.Parameters.AddWithValue("@AccountOpeningDate", "" & DR("dteKayitTarihi"))
                cmd.ExecuteNonQuery()
            ElseIf musterisayisi = 1 Then
                ' Only name, phone and address change, with the address taken from sAdres1. The
                ' parameters follow the ? order, with Id last.
                cmd.CommandText = "Update Customers set Name = ?,PhoneNumber = ?,Address = ? Where Id = ?"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@Name", "" & DR("sAciklama"))
                cmd.Parameters.AddWithValue("@PhoneNumber", "" & DR("sEvTelefonu"))
                cmd.Parameters.AddWithValue("@Address", "" & DR("sAdres1"))
                cmd.Parameters.AddWithValue("@Id", "" & DR("nFirmaID"))
                cmd.ExecuteNonQuery()
            End If
            sayi = sayi + 1
            maxSayac = maxSayac + 1

            ' The progress display advances after each customer and shows its code and name.
            Progress.Progress(maxSayac, Sorgu_sDil("Kodu:", sDil) & DR("sKodu").ToString & vbTab & Sorgu_sDil("Adı:", sDil) & DR("sAciklama").ToString)

        Next
        Connection1.Close()
        Finally
            ' The connection is closed even if an insert or update throws. HideProgress below runs
            ' only when the loop completes.
            Connection1.Close()
        End Try
        Progress.HideProgress()
        '<-- SambaPos için eklendi
    End Sub
End Class
