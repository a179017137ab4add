' Stock data is written to a SQL Server database over OLE DB by private methods on this form. One
' method adds a stock row and returns its new identity, and others add a row of fifteen class
' codes, a barcode row, and one price row for each stock that matches a model. Every method builds
' its own connection from the shared connection field and closes it before returning. The price
' insert reads nStokID from existing tbStok rows, so it only reaches stocks that are already
' saved. tbSonKod gets a code from a modal dialog instead of the database.
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Partial Public Class frm_stok_kart_kisa
    Inherits DevExpress.XtraEditors.XtraForm
    ''' <summary>
    ''' connection is used as the OLE DB connection string, and firmano, donemno, connection and
    ''' kullanici are passed on to the code dialog in tbSonKod.
    ''' </summary>
    Public firmano, donemno, connection As Object
    ''' <summary>
    ''' The local nStokID declared in tbStok_kaydet_yeni hides this field, so saving a stock leaves
    ''' this field unchanged.
    ''' </summary>
    Public nStokID As Object
    Public kullanici As String
    ''' <summary>
    ''' Parameters of the same names hide these fields inside the insert methods, so those methods
    ''' use only the values passed to them.
    ''' </summary>
    Public sKodu, sModel As Object
#Region "YENİ"

    ''' <summary>
    ''' Inserts one tbStok row from the thirty arguments and returns the identity that the database
    ''' assigns to it.
    ''' </summary>
    Private Function tbStok_kaydet_yeni(ByVal sKodu As String, ByVal sAciklama As String, ByVal sKisaAdi As String, ByVal nStokTipi As Long, ByVal sBedenTipi As String, ByVal sKavalaTipi As String, ByVal sRenk As String, ByVal sBeden As String, ByVal sKavala As String, ByVal sBirimCinsi1 As String, ByVal sBirimCinsi2 As String, ByVal nIskontoYuzdesi As Decimal, ByVal sKdvTipi As String, ByVal nTeminSuresi As Decimal, ByVal lAsgariMiktar As Decimal, ByVal lAzamiMiktar As Decimal, ByVal sOzelNot As String, ByVal nFiyatlandirma As Long, ByVal sModel As String, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As DateTime, ByVal bEksiyeDusulebilirmi As Byte, ByVal sDefaultAsortiTipi As String, ByVal bEksideUyarsinmi As Byte, ByVal bOTVVar As Byte, ByVal sOTVTipi As String, ByVal nIskontoYuzdesiAV As Decimal, ByVal bEk1 As Byte, ByVal nEk2 As String, ByVal nAgirlik As Decimal) As Decimal
        Dim cmd As OleDbCommand
        Dim con As New OleDbConnection
        cmd = New OleDbCommand
        cmd.Connection = con
        con.ConnectionString = connection
        If con.State = ConnectionState.Closed Then
            con.Open()
        End If
        ' The text names thirty columns and has thirty placeholders, and each placeholder takes
        ' the parameter in the same position.
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO tbStok (sKodu, sAciklama, sKisaAdi, nStokTipi, sBedenTipi, sKavalaTipi, sRenk, sBeden, sKavala, sBirimCinsi1, sBirimCinsi2, nIskontoYuzdesi, sKdvTipi, nTeminSuresi, lAsgariMiktar, lAzamiMiktar, sOzelNot, nFiyatlandirma, sModel, sKullaniciAdi, dteKayitTarihi, bEksiyeDusulebilirmi, sDefaultAsortiTipi, bEksideUyarsinmi, bOTVVar, sOTVTipi, nIskontoYuzdesiAV, bEk1, nEk2,nAgirlik) " & _
     "VALUES     (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)")
        ' OLE DB fills "?" placeholders by position and ignores the parameter name, so the order
        ' of these calls must match the column list exactly. Adding a column means adding its
        ' parameter at the same place.
        cmd.Parameters.AddWithValue("?", sKodu)
        cmd.Parameters.AddWithValue("?", sAciklama)
        cmd.Parameters.AddWithValue("?", sKisaAdi)
        cmd.Parameters.AddWithValue("?", nStokTipi)
        cmd.Parameters.AddWithValue("?", sBedenTipi)
        cmd.Parameters.AddWithValue("?", sKavalaTipi)
        cmd.Parameters.AddWithValue("?", sRenk)
        cmd.Parameters.AddWithValue("?", sBeden)
        cmd.Parameters.AddWithValue("?", sKavala)
        cmd.Parameters.AddWithValue("?", sBirimCinsi1)
        cmd.Parameters.AddWithValue("?", sBirimCinsi2)
        cmd.Parameters.AddWithValue("?", nIskontoYuzdesi)
        cmd.Parameters.AddWithValue("?", sKdvTipi)
        cmd.Parameters.AddWithValue("?", nTeminSuresi)
        cmd.Parameters.AddWithValue("?", lAsgariMiktar)
        cmd.Parameters.AddWithValue("?", lAzamiMiktar)
        cmd.Parameters.AddWithValue("?", sOzelNot)
        cmd.Parameters.AddWithValue("?", nFiyatlandirma)
        cmd.Parameters.AddWithValue("?", sModel)
        cmd.Parameters.AddWithValue("?", sKullaniciAdi)
        cmd.Parameters.AddWithValue("?", dteKayitTarihi)
        cmd.Parameters.AddWithValue("?", bEksiyeDusulebilirmi)
        cmd.Parameters.AddWithValue("?", sDefaultAsortiTipi)
        cmd.Parameters.AddWithValue("?", bEksideUyarsinmi)
        cmd.Parameters.AddWithValue("?", bOTVVar)
        cmd.Parameters.AddWithValue("?", sOTVTipi)
        cmd.Parameters.AddWithValue("?", nIskontoYuzdesiAV)
        cmd.Parameters.AddWithValue("?", bEk1)
        cmd.Parameters.AddWithValue("?", nEk2)
        cmd.Parameters.AddWithValue("?", nAgirlik)
        cmd.ExecuteNonQuery()
        ' The parameters are cleared because the next statement has no placeholders.
        cmd.Parameters.Clear()
        ' @@identity is read on the same open connection, so it gives the last identity made in
        ' this session, including one made by a trigger on tbStok.
        cmd.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT @@identity"
        Dim nStokID As Object
        nStokID = cmd.ExecuteScalar()
        con.Close()
        ' If the database returns no identity, the value is DBNull and CDec throws an error
        ' instead of returning a number.
        Return CDec(nStokID)
    End Function
    ''' <summary>
    ''' Inserts one tbStokSinifi row that links a stock ID to fifteen class codes, passed in the
    ''' same order as the columns.
    ''' </summary>
    Private Sub tbStokSinifi_kaydet_yeni(ByVal nStokID As String, ByVal sSinifKodu1 As String, ByVal sSinifKodu2 As String, ByVal sSinifKodu3 As String, ByVal sSinifKodu4 As String, ByVal sSinifKodu5 As String, ByVal sSinifKodu6 As String, ByVal sSinifKodu7 As String, ByVal sSinifKodu8 As String, ByVal sSinifKodu9 As String, ByVal sSinifKodu10 As String, ByVal sSinifKodu11 As String, ByVal sSinifKodu12 As String, ByVal sSinifKodu13 As String, ByVal sSinifKodu14 As String, ByVal sSinifKodu15 As String)
        Dim cmd As OleDbCommand
        Dim con As New OleDbConnection
        cmd = New OleDbCommand
        cmd.Connection = con
        con.ConnectionString = connection
        If con.State = ConnectionState.Closed Then
            con.Open()
        End If
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO tbStokSinifi (nStokID, sSinifKodu1, sSinifKodu2, sSinifKodu3, sSinifKodu4, sSinifKodu5, sSinifKodu6, sSinifKodu7, sSinifKodu8, sSinifKodu9, sSinifKodu10, sSinifKodu11, sSinifKodu12, sSinifKodu13, sSinifKodu14, sSinifKodu15) " & _
     "VALUES     (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,  ?, ?, ?, ?, ?)")
        cmd.Parameters.AddWithValue("?", nStokID)
        cmd.Parameters.AddWithValue("?", sSinifKodu1)
        cmd.Parameters.AddWithValue("?", sSinifKodu2)
        cmd.Parameters.AddWithValue("?", sSinifKodu3)
        cmd.Parameters.AddWithValue("?", sSinifKodu4)
        cmd.Parameters.AddWithValue("?", sSinifKodu5)
        cmd.Parameters.AddWithValue("?", sSinifKodu6)
        cmd.Parameters.AddWithValue("?", sSinifKodu7)
        cmd.Parameters.AddWithValue("?", sSinifKodu8)
        cmd.Parameters.AddWithValue("?", sSinifKodu9)
        cmd.Parameters.AddWithValue("?", sSinifKodu10)
        cmd.Parameters.AddWithValue("?", sSinifKodu11)
        cmd.Parameters.AddWithValue("?", sSinifKodu12)
        cmd.Parameters.AddWithValue("?", sSinifKodu13)
        cmd.Parameters.AddWithValue("?", sSinifKodu14)
        cmd.Parameters.AddWithValue("?", sSinifKodu15)
        cmd.ExecuteNonQuery()
        con.Close()
    End Sub
    ''' <summary>
    ''' Inserts one tbStokBarkodu row for a stock. The six parameters follow the order of the six
    ''' columns.
    ''' </summary>
    Private Sub tbStokBarkodu_kaydet_yeni(ByVal nStokID As Long, ByVal sBarkod As String, ByVal nKisim As Integer, ByVal nFirmaID As Integer, ByVal sKarsiStokKodu As String, ByVal sKarsiStokAciklama As String)
        Dim cmd As OleDbCommand
        Dim con As New OleDbConnection
        cmd = New OleDbCommand
        cmd.Connection = con
        con.ConnectionString = connection
        If con.State = ConnectionState.Closed Then
            con.Open()
        End If
        cmd.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED INSERT INTO tbStokBarkodu (nStokID, sBarkod, nKisim, nFirmaID, sKarsiStokKodu, sKarsiStokAciklama) " & _
     "VALUES     (?, ?, ?, ?, ?, ?)")
        cmd.Parameters.AddWithValue("?", nStokID)
        cmd.Parameters.AddWithValue("?", sBarkod)
        cmd.Parameters.AddWithValue("?", nKisim)
        cmd.Parameters.AddWithValue("?", nFirmaID)
        cmd.Parameters.AddWithValue("?", sKarsiStokKodu)
        cmd.Parameters.AddWithValue("?", sKarsiStokAciklama)
        cmd.ExecuteNonQuery()
        con.Close()
    End Sub
    ''' <summary>
    ''' nFiyatlandirma sets how far the price spreads: 0 matches on model, 1 on model and colour, 2
    ''' on model, colour and size. For example, model "M1" with value 1 and colour "R" adds one
    ''' price row for each tbStok row whose model is M1 and colour is R.
    ''' </summary>
    Private Sub tbStokFiyati_ekle_yeni(ByVal nFiyatlandirma As Long, ByVal sModel As String, ByVal sRenk As String, ByVal sBeden As String, ByVal sFiyatTipi As String, ByVal lFiyat As Decimal, ByVal dteFiyatTespitTarihi As DateTime, ByVal sKullaniciAdi As String)
        Dim cmd As New OleDbCommand
        Dim con As New OleDbConnection
        con.ConnectionString = connection
        cmd.Connection = con
        If con.State = ConnectionState.Closed Then
            con.Open()
        End If
        ' With implicit transactions on, the insert below opens a transaction, and that
        ' transaction stays open until the COMMIT further down, or the ROLLBACK when it fails.
        Try
        ' Setting implicit transactions on makes SQL Server open a transaction with the insert,
        ' which the COMMIT below then closes.
        cmd.CommandText = "set implicit_transactions on "
        cmd.ExecuteNonQuery()
        ' For any other nFiyatlandirma value, no branch runs and CommandText still holds the
        ' implicit_transactions statement. That statement runs again, so nothing is inserted and
        ' no error is raised.
        If nFiyatlandirma = 0 Then
            ' The INSERT…SELECT writes nStokID, the four parameters and the server time from
            ' getdate(). If no stock matches, no rows are written and no error is raised.
            cmd.CommandText = "SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED insert tbStokFiyati   select nStokID , ? , ? , ? , ? , getdate ()  from tbStok where sModel = ?"
            cmd.Parameters.AddWithValue("?", sFiyatTipi)
            cmd.Parameters.AddWithValue("?", lFiyat)
            cmd.Parameters.AddWithValue("?", dteFiyatTespitTarihi)
            cmd.Parameters.AddWithValue("?", sKullaniciAdi)
            ' The model parameter comes after the four value parameters because its placeholder is
            ' in the WHERE clause, which comes after the SELECT list.
            cmd.Parameters.AddWithValue("?", sModel)
        ElseIf nFiyatlandirma = 1 Then
            cmd.CommandText = "SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED insert tbStokFiyati   select nStokID , ? , ? , ? , ? , getdate ()  from tbStok where sModel = ? and sRenk =?"
            cmd.Parameters.AddWithValue("?", sFiyatTipi)
            cmd.Parameters.AddWithValue("?", lFiyat)
            cmd.Parameters.AddWithValue("?", dteFiyatTespitTarihi)
            cmd.Parameters.AddWithValue("?", sKullaniciAdi)
            cmd.Parameters.AddWithValue("?", sModel)
            cmd.Parameters.AddWithValue("?", sRenk)
        ElseIf nFiyatlandirma = 2 Then
            cmd.CommandText = "SET DATEFORMAT DMY SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED insert tbStokFiyati   select nStokID , ? , ? , ? , ? , getdate ()  from tbStok where sModel = ? and sRenk =? and sBeden =?"
            cmd.Parameters.AddWithValue("?", sFiyatTipi)
            cmd.Parameters.AddWithValue("?", lFiyat)
            cmd.Parameters.AddWithValue("?", dteFiyatTespitTarihi)
            cmd.Parameters.AddWithValue("?", sKullaniciAdi)
            cmd.Parameters.AddWithValue("?", sModel)
            cmd.Parameters.AddWithValue("?", sRenk)
            cmd.Parameters.AddWithValue("?", sBeden)
        End If
        cmd.ExecuteNonQuery()
        ' The parameters are cleared so the COMMIT and SET statements below run without the
        ' insert's values.
        cmd.Parameters.Clear()
        ' The @@TRANCOUNT check stops an error when no transaction is open, for example when the
        ' statement above was not an insert.
        cmd.CommandText = "IF @@TRANCOUNT > 0 COMMIT TRAN"
        cmd.ExecuteNonQuery()
        ' This puts the session setting back after the commit, while the connection is still open.
        cmd.CommandText = "set implicit_transactions off "
        cmd.ExecuteNonQuery()
        Catch
            ' A failed insert is rolled back and its connection closed, so it holds no locks;
            ' the error still goes on to the caller.
            cmd.Parameters.Clear()
            ' The same @@TRANCOUNT check keeps the rollback from failing when the error happened
            ' before any transaction started.
            cmd.CommandText = "IF @@TRANCOUNT > 0 ROLLBACK TRAN"
            cmd.ExecuteNonQuery()
            con.Close()
            ' Throw with no argument passes on the original exception and its stack trace.
            Throw
        End Try
        ' This close is reached only on success, because the Catch block closes the connection
        ' itself before rethrowing.
        con.Close()
        cmd = Nothing
        con = Nothing
    End Sub
    ''' <summary>
    ''' Shows a modal code dialog with this form's company, period, connection and user, and returns
    ''' the text of the dialog's lbl_Kod label.
    ''' </summary>
    Private Function tbSonKod(ByVal islem As String) As String
        Dim frm As New frm_tbSonKod
        frm.firmano = firmano
        frm.donemno = donemno
        frm.connection = connection
        frm.kullanici = kullanici
        frm.islem = islem
        ' The function returns this empty string when the dialog ends with any result other than
        ' OK.
        Dim nstring As String = ""
        ' Passing Me makes this form the owner, so the dialog stays on top of it until it is
        ' closed.
        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            nstring = frm.lbl_Kod.Text
        End If
        ' The dialog's label is read before this Close, so the returned code is not lost.
        frm.Close()
        frm = Nothing
        Return nstring
    End Function
#End Region

End Class
