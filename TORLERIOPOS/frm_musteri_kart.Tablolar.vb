Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Columns.GridColumn
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.Utils.Win
Imports System.Data
Partial Public Class frm_musteri_kart
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Set by the opener before the form loads. connection is the OLE DB connection string every
    ''' query here uses, and nMusteriID is the customer key, where 0 asks Load to create a new
    ''' customer. lKodu is the code given to that new customer, and kullanici is the user name saved
    ''' with new rows.
    ''' </summary>
    Public connection, nMusteriID, lKodu, kullanici As Object
    Private ds_cari As DataSet
    ''' <summary>
    ''' The focused child's name and surname as stored in the database. Child rows are found by
    ''' customer, name and surname, so these are the key that edits and deletes match against.
    ''' </summary>
    Private sCocukAdi, sCocukSoyadi As String

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ds_tbMusteriKarti As System.Data.DataSet
    Friend WithEvents ds_tbMusteriEkKart As System.Data.DataSet
    Friend WithEvents ds_tbMusteriCocugu As System.Data.DataSet
    Friend WithEvents GridControl3 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView3 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridControl4 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridControl5 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView4 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ds_tbMusteriOzelNot As System.Data.DataSet
    Friend WithEvents GridView5 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents btn_ReferansSec As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents lbl_Referans As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl6 As DevExpress.XtraGrid.GridControl
    Friend WithEvents ds_tbMusteriResim As System.Data.DataSet
    Friend WithEvents GridView6 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ds_tbMusteriSinifi As System.Data.DataSet

    ''' <summary>
    ''' Inserts one child row for the customer, and the sAdi and sSoyadi columns are each filled
    ''' with 8 characters cut from their own NEWID. SUBSTRING from position 0 with length 9 covers
    ''' positions 0 to 8; position 0 holds nothing, so 8 remain. The birth date is the Date's text
    ''' in the current culture, which SQL Server reads day first because of SET DATEFORMAT DMY.
    ''' </summary>
    Private Sub tbMusteriCocugu_kaydet_yeni(ByVal nMusteriID As String, ByVal sAdi As String, ByVal sSoyadi As String, ByVal nCinsiyet As Long, ByVal dteDogumTarihi As Date, ByVal sDogumYeri As String, ByVal sOzelNot As String)
        Dim cmd As New OleDb.OleDbCommand
        Dim Baglan As New OleDb.OleDbConnection
        cmd.Connection = Baglan
        Baglan.ConnectionString = connection
        ' Finally closes the connection and disposes the command whether or not the insert
        ' succeeds, and the exception itself still reaches the caller.
        Try
        If Baglan.State = ConnectionState.Closed Then Baglan.Open()
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY " & _
            "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
            "INSERT INTO tbMusteriCocugu " & _
            "(nMusteriID, sAdi, sSoyadi, nCinsiyet, dteDogumTarihi, sDogumYeri, sOzelNot) " & _
            "VALUES     ('" & Replace(nMusteriID, "'", "''") & "', SUBSTRING(CAST(NEWID() AS NVARCHAR(36)), 0, 9), SUBSTRING(CAST(NEWID() AS NVARCHAR(36)), 0, 9), " & nCinsiyet & ", '" & dteDogumTarihi & "', '" & Replace(sDogumYeri, "'", "''") & "', '" & Replace(sOzelNot, "'", "''") & "')")
        cmd.ExecuteNonQuery()
        Finally
            Baglan.Close()
            cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Updates the child row still stored under the old name sCocukAdi/sCocukSoyadi, since the new
    ''' name may be the very value that changed: renaming A to B matches the row still named A.
    ''' Every row of this customer with that old name and surname is updated.
    ''' </summary>
    Private Sub tbMusteriCocugu_kaydet_duzelt(ByVal nMusteriID As String, ByVal sAdi As String, ByVal sSoyadi As String, ByVal nCinsiyet As Long, ByVal dteDogumTarihi As Date, ByVal sDogumYeri As String, ByVal sOzelNot As String, ByVal sCocukAdi As String, ByVal sCocukSoyadi As String)
        Dim cmd As New OleDb.OleDbCommand
        Dim Baglan As New OleDb.OleDbConnection
        Try
        cmd.Connection = Baglan
        Baglan.ConnectionString = connection
        If Baglan.State = ConnectionState.Closed Then Baglan.Open()
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY " & _
                                      "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
                                      "UPDATE    tbMusteriCocugu SET " & _
                                      "             sAdi = '" & Replace(sAdi, "'", "''") & "', " & _
                                      "sSoyadi = '" & Replace(sSoyadi, "'", "''") & "', " & _
                                      "nCinsiyet = '" & nCinsiyet & "', " & _
                                      "dteDogumTarihi = '" & dteDogumTarihi & "', " & _
                                      "sDogumYeri = '" & Replace(sDogumYeri, "'", "''") & "', " & _
                                      "sOzelNot = '" & Replace(sOzelNot, "'", "''") & "' " & _
                                      "Where nMusteriID = '" & Replace(nMusteriID, "'", "''") & "' and sAdi = '" & Replace(sCocukAdi, "'", "''") & "' and sSoyadi = '" & Replace(sCocukSoyadi, "'", "''") & "' ")
        cmd.ExecuteNonQuery()
        Finally
            Baglan.Close()
            cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes by customer, name and surname, so every row of this customer with that name and
    ''' surname is removed.
    ''' </summary>
    Private Sub tbMusteriCocugu_kaydet_Sil(ByVal nMusteriID As String, ByVal sAdi As String, ByVal sSoyadi As String, ByVal nCinsiyet As Long, ByVal dteDogumTarihi As Date, ByVal sDogumYeri As String, ByVal sOzelNot As String)
        Dim cmd As New OleDb.OleDbCommand
        Dim Baglan As New OleDb.OleDbConnection
        Try
        cmd.Connection = Baglan
        Baglan.ConnectionString = connection
        If Baglan.State = ConnectionState.Closed Then Baglan.Open()
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY " & _
            "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
            "Delete From    tbMusteriCocugu  Where nMusteriID = '" & Replace(nMusteriID, "'", "''") & "' and sAdi = '" & Replace(sAdi, "'", "''") & "' and sSoyadi = '" & Replace(sSoyadi, "'", "''") & "' ")
        cmd.ExecuteNonQuery()
        Finally
            Baglan.Close()
            cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the caption as an N'' Unicode literal and the order as a number, for the picture
    ''' matched by customer and nMusteriResimID.
    ''' </summary>
    Private Sub tbMusteriResim_kaydet_duzelt(ByVal nMusteriResimID As Long, ByVal nMusteriID As String, ByVal sAciklama As String, ByVal nSira As Integer, ByVal sKullaniciAdi As String, ByVal dteKayitTarihi As Date)
        Dim cmd As New OleDb.OleDbCommand
        Dim Baglan As New OleDb.OleDbConnection
        Try
        cmd.Connection = Baglan
        Baglan.ConnectionString = connection
        If Baglan.State = ConnectionState.Closed Then Baglan.Open()
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY " & _
          "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
          "UPDATE    tbMusteriResim SET " & _
          "             sAciklama = N'" & Replace(sAciklama, "'", "''") & "'," & _
          "nSira = " & nSira & _
          " Where nMusteriID = '" & Replace(nMusteriID, "'", "''") & "' and nMusteriResimID = '" & nMusteriResimID & "' ")
        cmd.ExecuteNonQuery()
        Finally
            Baglan.Close()
            cmd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Removes the picture row matched by customer and picture key.
    ''' </summary>
    Private Sub tbMusteriResim_kaydet_Sil(ByVal nMusteriID As String, ByVal nMusteriResimID As Integer)
        Dim cmd As New OleDb.OleDbCommand
        Dim Baglan As New OleDb.OleDbConnection
        Try
        cmd.Connection = Baglan
        Baglan.ConnectionString = connection
        If Baglan.State = ConnectionState.Closed Then Baglan.Open()
        cmd.CommandText = sorgu_query("SET DATEFORMAT DMY " & _
            "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
            "Delete From    tbMusteriResim  Where nMusteriID = '" & Replace(nMusteriID, "'", "''") & "' and nMusteriResimID = " & nMusteriResimID & " ")
        cmd.ExecuteNonQuery()
        Finally
            Baglan.Close()
            cmd.Dispose()
        End Try
    End Sub


#Region " tbMusteriCocugu "


    ''' <summary>
    ''' Copies the focused row's current name into the key fields. With an empty list nothing
    ''' changes, so the fields keep their previous values.
    ''' </summary>
    Private Sub tbMusteriCocugu_satir_info()
        If GridView3.RowCount > 0 Then
            Dim _Satir As DataRow
            _Satir = GridView3.GetDataRow(GridView3.FocusedRowHandle)

            sCocukAdi = _Satir.Item("sAdi")
            sCocukSoyadi = _Satir.Item("sSoyadi")

            _Satir = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A new child is saved at once; tbMusteriCocugu_kaydet_yeni gives it a name of its own, which
    ''' the user types over in the list.
    ''' </summary>
    Private Sub tbMusteriCocugu_ekle()
        ' The insert is followed by a full reload. The new DataSet is a different object, so the
        ' grid must be bound to it again.
        tbMusteriCocugu_kaydet_yeni(nMusteriID, "", "", 0, Today, "", "")
        ds_tbMusteriCocugu = Dataload_tbMusteriCocugu(nMusteriID)
        Me.GridControl3.DataSource = ds_tbMusteriCocugu.Tables(0)
        ' Refreshes the key fields so that a following edit matches the focused row's stored name.
        tbMusteriCocugu_satir_info()
    End Sub

    Private Sub GridView3_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView3.FocusedRowChanged
        ' Keeps the key fields on the stored name of the row in focus. This runs before any cell
        ' of that row is edited, so CellValueChanged still knows the name the row had.
        tbMusteriCocugu_satir_info()
    End Sub

    ' An edited child is saved under the name it had when its row was focused.
    Private Sub GridView3_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView3.CellValueChanged
        ' The DataRow already holds the new cell value here. Each value goes through hucre, so an
        ' empty cell does not reach the typed parameters as DBNull.
        Dim _Satir As DataRow = GridView3.GetDataRow(e.RowHandle)
        tbMusteriCocugu_kaydet_duzelt(nMusteriID, hucre(_Satir.Item("sAdi")), hucre(_Satir.Item("sSoyadi")), hucre(_Satir.Item("nCinsiyet")), hucre(_Satir.Item("dteDogumTarihi")), hucre(_Satir.Item("sDogumYeri")), hucre(_Satir.Item("sOzelNot")), sCocukAdi, sCocukSoyadi)
        ' Reads the key again, now the saved new name, so a second edit on the same row still
        ' finds it.
        tbMusteriCocugu_satir_info()
    End Sub

    ''' <summary>
    ''' A cell's value, an empty one (DBNull) as Nothing, which reaches a String, Long or Date
    ''' parameter as its empty value.
    ''' </summary>
    Private Function hucre(ByVal deger As Object) As Object
        ' For example, an empty nCinsiyet cell reaches tbMusteriCocugu_kaydet_duzelt as 0, and an
        ' empty sDogumYeri as Nothing, which the string concatenation there writes as ''.
        If IsDBNull(deger) Then Return Nothing
        Return deger
    End Function

    ''' <summary>
    ''' Confirms, deletes, then reloads the list and puts focus back on the same row handle. The
    ''' reload and refocus happen even when the user answers No.
    ''' </summary>
    Private Sub tbMusteriCocugu_Satir_sil()
        If GridView3.RowCount > 0 Then
            Dim _Satir As DataRow
            Dim nFocusedRowHandle
            _Satir = GridView3.GetDataRow(GridView3.FocusedRowHandle)
            nFocusedRowHandle = GridView3.FocusedRowHandle
            If DevExpress.XtraEditors.XtraMessageBox.Show(_Satir.Item("sAdi") & vbTab & _Satir.Item("sSoyadi") & KeyCode.Sorgu_sDil(" İsimli Çocuk Kaydını Silmek istediğinize Emin misiniz...?", sDil), KeyCode.Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then _
                tbMusteriCocugu_kaydet_Sil(nMusteriID, hucre(_Satir.Item("sAdi")), hucre(_Satir.Item("sSoyadi")), hucre(_Satir.Item("nCinsiyet")), hucre(_Satir.Item("dteDogumTarihi")), hucre(_Satir.Item("sDogumYeri")), hucre(_Satir.Item("sOzelNot")))

            ds_tbMusteriCocugu = Dataload_tbMusteriCocugu(nMusteriID)

            Me.GridControl3.DataSource = ds_tbMusteriCocugu.Tables(0)
            Me.GridControl3.DataMember = Nothing


            ' After a delete, the row that followed the deleted one now sits at this handle and
            ' takes the focus.
            GridView3.FocusedRowHandle = nFocusedRowHandle
            _Satir = Nothing

            nFocusedRowHandle = Nothing
        End If
    End Sub
#End Region


#Region " tbMusteriOzelNot "

    ''' <summary>
    ''' Same confirm, delete, reload and refocus sequence as the child list, for the notes grid; the
    ''' question shows the note's dteKayitTarihi.
    ''' </summary>
    Private Sub tbMusteriOzelNot_Satir_sil()
        If GridView4.RowCount > 0 Then
            Dim _Satir As DataRow
            Dim nFocusedRowHandle
            _Satir = GridView4.GetDataRow(GridView4.FocusedRowHandle)
            nFocusedRowHandle = GridView4.FocusedRowHandle
            If DevExpress.XtraEditors.XtraMessageBox.Show(_Satir.Item("dteKayitTarihi") & vbTab & KeyCode.Sorgu_sDil(" Tarihli Notu Silmek istediğinize Emin misiniz...?", sDil), KeyCode.Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then _
                tbMusteriOzelNot_kaydet_sil(nMusteriID, _Satir.Item("dteGirisTarihi"), _Satir.Item("sText"), _Satir.Item("sKullaniciAdi"), _Satir.Item("dteKayitTarihi"))

            ds_tbMusteriOzelNot = Dataload_tbMusteriOzelNot(nMusteriID)

            Me.GridControl5.DataSource = ds_tbMusteriOzelNot.Tables(0)
            Me.GridControl5.DataMember = Nothing


            GridView4.FocusedRowHandle = nFocusedRowHandle
            _Satir = Nothing

            nFocusedRowHandle = Nothing
        End If
    End Sub

#End Region

#Region " tbMusteriResim "

    ' A picture's caption or order edited in the list is saved at once.
    Private Sub GridView6_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView6.CellValueChanged
        ' Saves the edited row's caption and order through hucre, so an empty order cell reaches
        ' the Integer parameter as 0.
        Dim _Satir As DataRow = GridView6.GetDataRow(e.RowHandle)
        tbMusteriResim_kaydet_duzelt(_Satir.Item("nMusteriResimID"), nMusteriID, hucre(_Satir.Item("sAciklama")), hucre(_Satir.Item("nSira")), kullanici, Now)
    End Sub

    ''' <summary>
    ''' Pictures are deleted by nMusteriResimID within the customer, after the same confirmation as
    ''' the other lists.
    ''' </summary>
    Private Sub tbMusteriResim_Satir_sil()
        If GridView6.RowCount > 0 Then
            Dim _Satir As DataRow
            Dim nFocusedRowHandle
            _Satir = GridView6.GetDataRow(GridView6.FocusedRowHandle)
            nFocusedRowHandle = GridView6.FocusedRowHandle
            If DevExpress.XtraEditors.XtraMessageBox.Show(_Satir.Item("dteKayitTarihi") & vbTab & KeyCode.Sorgu_sDil(" Tarihli Resmi Silmek istediğinize Emin misiniz...?", sDil), KeyCode.Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then _
                tbMusteriResim_kaydet_Sil(nMusteriID, _Satir.Item("nMusteriResimID"))

            ds_tbMusteriResim = Dataload_tbMusteriResim(nMusteriID)

            Me.GridControl6.DataSource = ds_tbMusteriResim.Tables(0)
            Me.GridControl6.DataMember = Nothing


            GridView6.FocusedRowHandle = nFocusedRowHandle
            _Satir = Nothing

            nFocusedRowHandle = Nothing
        End If
    End Sub

#End Region

#Region " tbMusteriKarti "


    ''' <summary>
    ''' For customer cards, the question shows nKartNo and the whole row is handed to
    ''' tbMusteriKarti_kaydet_sil. The list is then reloaded and refocused as in the others.
    ''' </summary>
    Private Sub tbMuseriKarti_Satir_sil()
        If GridView1.RowCount > 0 Then
            Dim _Satir As DataRow
            Dim nFocusedRowHandle
            _Satir = GridView1.GetDataRow(GridView1.FocusedRowHandle)
            nFocusedRowHandle = GridView1.FocusedRowHandle
            If DevExpress.XtraEditors.XtraMessageBox.Show(_Satir.Item("nKartNo") & vbTab & KeyCode.Sorgu_sDil("Nolu Kart Kaydını Silmek istediğinize Emin misiniz...?", sDil), KeyCode.Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then _
                tbMusteriKarti_kaydet_sil(nMusteriID, _Satir.Item("nKartNo"), _Satir.Item("sAciklama"), _Satir.Item("dteSonKullanmaTarihi"), _Satir.Item("sKullaniciAdi"), _Satir.Item("dteKayitTarihi"))

            ds_tbMusteriKarti = Dataload_tbMusteriKarti(nMusteriID)

            Me.GridControl1.DataSource = ds_tbMusteriKarti.Tables(0)
            Me.GridControl1.DataMember = Nothing


            GridView1.FocusedRowHandle = nFocusedRowHandle
            _Satir = Nothing

            nFocusedRowHandle = Nothing
        End If

    End Sub
#End Region

#Region " tbEkKarti "
    Private Sub tbMusteriEkKart_ekle()

    End Sub

    Private Sub tbMusteriEkKart_duzelt()


    End Sub


    ''' <summary>
    ''' Extra cards are deleted by nEkKartID, and the list bound to GridControl4 is then reloaded
    ''' and refocused.
    ''' </summary>
    Private Sub tbMuseriEkKart_Satir_sil()
        If GridView5.RowCount > 0 Then
            Dim _Satir As DataRow
            Dim nFocusedRowHandle
            _Satir = GridView5.GetDataRow(GridView5.FocusedRowHandle)
            nFocusedRowHandle = GridView5.FocusedRowHandle
            If DevExpress.XtraEditors.XtraMessageBox.Show(_Satir.Item("sAdi") & vbTab & _Satir.Item("sSoyadi") & vbTab & KeyCode.Sorgu_sDil("İsimli EkKart Kaydını Silmek istediğinize Emin misiniz...?", sDil), KeyCode.Sorgu_sDil("Dikkat", sDil), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then _
                tbMusteriEkKart_kaydet_sil(_Satir.Item("nEkKartID"), nMusteriID)

            ds_tbMusteriEkKart = Dataload_tbMusteriEkKart(nMusteriID)

            Me.GridControl4.DataSource = ds_tbMusteriEkKart.Tables(0)
            Me.GridControl4.DataMember = Nothing


            GridView5.FocusedRowHandle = nFocusedRowHandle
            _Satir = Nothing

            nFocusedRowHandle = Nothing
        End If

    End Sub
#End Region

    Private Sub tbKefilNufusu_duzelt(ByVal Tablo As String)
    End Sub
    ''' <summary>
    ''' Counts customers whose lKodu equals kod, so 0 means the code is still free. COUNT(*) is
    ''' never NULL, and ExecuteScalar's Object result is converted to Long on return.
    ''' </summary>
    Function sorgu_cari_kontrol(ByVal kod As String) As Long
        Dim qWhere = "WHERE (lKodu = '" & Replace(kod, "'", "''") & "') "
        Dim Baglanti_ As New OleDb.OleDbConnection
        Dim cmd_ As New OleDb.OleDbCommand, da_ As New OleDb.OleDbDataAdapter
        Baglanti_.ConnectionString = connection
        cmd_.Connection = Baglanti_
        Baglanti_.Open()

        cmd_.CommandText = sorgu_query("SET DATEFORMAT DMY " & _
        "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
        "SELECT     ISNULL(COUNT(*), 0) AS KAYIT " & _
        " FROM         tbMusteri " & qWhere & "")

        Dim kayit_
        Try
            kayit_ = cmd_.ExecuteScalar
        Finally
            Baglanti_.Close()
            cmd_.Dispose()
        End Try
        Return kayit_
    End Function

    ''' <summary>
    ''' Counts the customer's rows in the table named by Tablo. The name is placed into the SQL text
    ''' as it is, so callers pass fixed table names, as dataload does.
    ''' </summary>
    Function sorgu_tbMusteriTablo_kontrol(ByVal nMusteriID As String, ByVal Tablo As String) As Long
        Dim qWhere = "WHERE (nMusteriID = '" & Replace(nMusteriID, "'", "''") & "') "
        Dim Baglanti_ As New OleDb.OleDbConnection
        Dim cmd_ As New OleDb.OleDbCommand, da_ As New OleDb.OleDbDataAdapter
        Baglanti_.ConnectionString = connection
        cmd_.Connection = Baglanti_
        Baglanti_.Open()

        cmd_.CommandText = sorgu_query("SET DATEFORMAT DMY " & _
        "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
        "SELECT     ISNULL(COUNT(*), 0) AS KAYIT " & _
        " FROM         " & Tablo & "  " & qWhere & "")

        Dim kayit_
        Try
            kayit_ = cmd_.ExecuteScalar
        Finally
            Baglanti_.Close()
            cmd_.Dispose()
        End Try
        ' Returned as Long, the count lets dataload test for 0 to decide whether to add an empty
        ' row.
        Return kayit_
    End Function

    ''' <summary>
    ''' Fills ds_cari with key, code and full name of the customers with code kod. If sAdi or
    ''' sSoyadi is NULL, the joined name is NULL too under SQL Server's default concatenation rule.
    ''' </summary>
    Private Sub dataload_cari(ByVal kod As String)
        Dim qWhere = "WHERE (lKodu = '" & Replace(kod, "'", "''") & "') "
        ds_cari = sorgu(sorgu_query("SELECT     nMusteriID AS IND, lKodu AS MUSTERIKODU, sAdi + ' ' + sSoyadi AS MUSTERI FROM         tbMusteri " & qWhere & ""))
    End Sub

    ''' <summary>
    ''' Loads every section of the card. Each one-row section (classes, credit, both guarantors,
    ''' population) is counted first and given an empty row when it has none, so its bound editors
    ''' always find a row. List sections are loaded into new DataSets, and their grids are bound
    ''' again.
    ''' </summary>
    Private Sub dataload(ByVal nMusteriID As Long)
        Dim kayit As Long
        Dataload_tbMusteri(nMusteriID)
        ' tbMusteriSinifi must have its row before Dataload_tbMusteriSinifi runs, or GridControl11
        ' would show an empty list with nothing to edit.
        kayit = sorgu_tbMusteriTablo_kontrol(nMusteriID, "tbMusteriSinifi")
        If kayit = 0 Then
            tbMusteriSinifi_kaydet_yeni(nMusteriID, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
        End If
        Dataload_tbMusteriSinifi(nMusteriID)
        ds_tbMusteriKarti = Dataload_tbMusteriKarti(nMusteriID)
        Me.GridControl1.DataSource = ds_tbMusteriKarti.Tables(0)
        Me.GridControl1.DataMember = Nothing
        kayit = sorgu_tbMusteriTablo_kontrol(nMusteriID, "tbMusteriKredisi")
        If kayit = 0 Then
            ' A new credit row starts with zero amounts, today's dates and the fixed end date
            ' given here.
            tbMusteriKredisi_kaydet_yeni(nMusteriID, 0, Today(), Today(), #12/31/2048#, 0, kullanici, Now())
        End If
        Dataload_tbMusteriKredisi(nMusteriID)

        ' Both guarantor tables are checked and given an empty row before either is loaded.
        kayit = sorgu_tbMusteriTablo_kontrol(nMusteriID, "tbMusteriKefil1")
        If kayit = 0 Then
            tbMusteriKefil_kaydet_yeni("tbMusteriKefil1", nMusteriID, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 0, "", "", kullanici, Now())
        End If
        kayit = sorgu_tbMusteriTablo_kontrol(nMusteriID, "tbMusteriKefil2")
        If kayit = 0 Then
            tbMusteriKefil_kaydet_yeni("tbMusteriKefil2", nMusteriID, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 0, "", "", kullanici, Now())
        End If
        Dataload_tbMusteriKefil1(nMusteriID)
        Dataload_tbMusteriKefil2(nMusteriID)

        ' Children, notes, extra cards and pictures are lists. Each gets a new DataSet, and
        ' DataMember is cleared so that the grid shows the DataTable itself.
        ds_tbMusteriCocugu = Dataload_tbMusteriCocugu(nMusteriID)
        Me.GridControl3.DataSource = ds_tbMusteriCocugu.Tables(0)
        Me.GridControl3.DataMember = Nothing

        ds_tbMusteriOzelNot = Dataload_tbMusteriOzelNot(nMusteriID)
        Me.GridControl5.DataSource = ds_tbMusteriOzelNot.Tables(0)
        Me.GridControl5.DataMember = Nothing

        kayit = sorgu_tbMusteriTablo_kontrol(nMusteriID, "tbMusteriNufusu")
        If kayit = 0 Then
            tbMusteriNufusu_kaydet_yeni(nMusteriID, "", "", "", "", "", "", "01/01/1900", "", "", "", "", "", "", "", "", "", "", "", "", "")
        End If
        Dataload_tbMusteriNufusu(nMusteriID)
        ds_tbMusteriEkKart = Dataload_tbMusteriEkKart(nMusteriID)
        Me.GridControl4.DataSource = ds_tbMusteriEkKart.Tables(0)
        Me.GridControl4.DataMember = Nothing

        ds_tbMusteriResim = Dataload_tbMusteriResim(nMusteriID)
        Me.GridControl6.DataSource = ds_tbMusteriResim.Tables(0)
        Me.GridControl6.DataMember = Nothing

        ' The reference key comes from tbMusteriReferans into the button, and the label then shows
        ' that customer's name. Any failure of the name lookup is caught and leaves the label as
        ' it was.
        Me.btn_ReferansSec.Text = sorgu_nDeger("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED  Select nRefID from tbMusteriReferans Where nMusteriID ='" & nMusteriID & "'")
        Try
            Me.lbl_Referans.Text = sorgula_String("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED  Select sAdi + ' ' + sSoyadi from tbMusteri Where nMusteriID ='" & Replace(btn_ReferansSec.Text, "'", "''") & "'")
        Catch ex As Exception
        End Try

        ' Sets the child key fields for the row focused after the rebind.
        tbMusteriCocugu_satir_info()

    End Sub

    ''' <summary>
    ''' Clearing first matters because Fill into an existing Table1 adds rows to it. The Try covers
    ''' a DataSet that has no table yet, where Tables(0) throws. Filling by the name Table1 reuses
    ''' that table when the DataSet already has it.
    ''' </summary>
    Sub Dataload_tbMusteri(ByVal nMusteriID As String)
        Try
            ds_tbMusteri.Tables(0).Clear()
        Catch ex As Exception
        End Try
        Dim Baglanti_ As New OleDb.OleDbConnection
        Dim cmd_ As New OleDb.OleDbCommand, da_ As New OleDb.OleDbDataAdapter
        Dim kayit As Integer
        Baglanti_.ConnectionString = connection
        da_.SelectCommand = cmd_
        cmd_.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT * " & _
                                       "From tbMusteri " & _
                                       "WHERE nMusteriID ='" & Replace(nMusteriID, "'", "''") & "'")
        cmd_.Connection = Baglanti_
        Baglanti_.Open()
        Try
            kayit = da_.Fill(ds_tbMusteri, "Table1")
        Finally
            Baglanti_.Close()
            cmd_.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Same clear-and-refill as Dataload_tbMusteri, for the first guarantor.
    ''' </summary>
    Sub Dataload_tbMusteriKefil1(ByVal nMusteriID As String)
        Try
            ds_tbMusteriKefil1.Tables(0).Clear()
        Catch ex As Exception
        End Try
        Dim Baglanti_ As New OleDb.OleDbConnection
        Dim cmd_ As New OleDb.OleDbCommand, da_ As New OleDb.OleDbDataAdapter
        Dim kayit As Integer
        Baglanti_.ConnectionString = connection
        da_.SelectCommand = cmd_
        cmd_.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT     * " & _
                                       "FROM         tbMusteriKefil1 " & _
                                       "WHERE nMusteriID ='" & Replace(nMusteriID, "'", "''") & "' ")
        cmd_.Connection = Baglanti_
        Baglanti_.Open()
        Try
            kayit = da_.Fill(ds_tbMusteriKefil1, "Table1")
        Finally
            Baglanti_.Close()
            cmd_.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Refills Table1 of a one-row section's data set (like Dataload_tbMusteriKefil1), so the
    ''' controls bound to it keep their source.
    ''' </summary>
    Private Sub dataload_tablo(ByVal ds As DataSet, ByVal Tablo As String, ByVal nMusteriID As String)
        ' Checks Tables.Count instead of catching the error on an empty DataSet. parametre_ekle
        ' fills the ? placeholder, while Tablo goes into the text as it is, so only fixed table
        ' names belong here.
        If ds.Tables.Count > 0 Then ds.Tables(0).Clear()
        Dim Baglanti_ As New OleDb.OleDbConnection
        Dim cmd_ As New OleDb.OleDbCommand, da_ As New OleDb.OleDbDataAdapter
        Baglanti_.ConnectionString = connection
        da_.SelectCommand = cmd_
        cmd_.CommandText = sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT * FROM " & Tablo & " WHERE nMusteriID = ?")
        parametre_ekle(cmd_, nMusteriID)
        cmd_.Connection = Baglanti_
        Baglanti_.Open()
        Try
            da_.Fill(ds, "Table1")
        Finally
            Baglanti_.Close()
            cmd_.Dispose()
        End Try
    End Sub

    Sub Dataload_tbMusteriKefil2(ByVal nMusteriID As String)
        dataload_tablo(ds_tbMusteriKefil2, "tbMusteriKefil2", nMusteriID)
    End Sub

    Sub Dataload_tbMusteriKredisi(ByVal nMusteriID As String)
        dataload_tablo(ds_tbMusteriKredisi, "tbMusteriKredisi", nMusteriID)
    End Sub

    Sub Dataload_tbMusteriNufusu(ByVal nMusteriID As String)
        dataload_tablo(ds_tbMusteriNufusu, "tbMusteriNufusu", nMusteriID)
    End Sub

    ''' <summary>
    ''' The customer's classes; each class column picks from tbMSinif as it is now.
    ''' </summary>
    Sub Dataload_tbMusteriSinifi(ByVal nMusteriID As String)
        ' After the refill, every column whose FieldName starts with sSinifKodu, in any case, gets
        ' a new lookup editor that stores sSinifKodu and shows sAciklama. Building it on each
        ' reload lets classes changed in the tbSinif editor show up.
        dataload_tablo(ds_tbMusteriSinifi, "tbMusteriSinifi", nMusteriID)
        GridControl11.DataSource = ds_tbMusteriSinifi.Tables(0)
        ' The class list is read again from tbMSinif, in code order, on every call.
        Dim siniflar As DataTable = sorgu("SELECT sSinifKodu, sAciklama FROM tbMSinif ORDER BY sSinifKodu").Tables(0)
        For Each kolon As GridColumn In GridView11.Columns
            If kolon.FieldName.StartsWith("sSinifKodu", StringComparison.OrdinalIgnoreCase) Then kolon.ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit With {.DataSource = siniflar, .ValueMember = "sSinifKodu", .DisplayMember = "sAciklama"}
        Next
    End Sub

    ''' <summary>
    ''' These loaders return a new DataSet on each call, and callers bind the grid to it again,
    ''' since the previous table no longer changes.
    ''' </summary>
    Function Dataload_tbMusteriKarti(ByVal nMusteriID As String) As DataSet
        Return sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT * FROM tbMusteriKarti WHERE nMusteriID = ?"), nMusteriID)
    End Function

    Function Dataload_tbMusteriEkKart(ByVal nMusteriID As String) As DataSet
        Return sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT * FROM tbMusteriEkKart WHERE nMusteriID = ?"), nMusteriID)
    End Function

    Function Dataload_tbMusteriCocugu(ByVal nMusteriID As String) As DataSet
        Return sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT * FROM tbMusteriCocugu WHERE nMusteriID = ?"), nMusteriID)
    End Function

    Function Dataload_tbMusteriOzelNot(ByVal nMusteriID As String) As DataSet
        Return sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT * FROM tbMusteriOzelNot WHERE nMusteriID = ?"), nMusteriID)
    End Function

    Function Dataload_tbMusteriResim(ByVal nMusteriID As String) As DataSet
        Return sorgu(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED SELECT * FROM tbMusteriResim WHERE nMusteriID = ?"), nMusteriID)
    End Function

    ''' <summary>
    ''' Runs query with one OLE DB parameter per value, in order, for the ? placeholders from left
    ''' to right; with no values, as for the tbMSinif list, the query runs as it is. Results go into
    ''' a fresh DataSet as TABLE1, so callers use Tables(0).
    ''' </summary>
    Private Function sorgu(ByVal query As String, ByVal ParamArray degerler() As Object) As DataSet
        Dim connStr As New OleDb.OleDbConnection()
        Dim da As New OleDb.OleDbDataAdapter()
        Dim cmd As New OleDb.OleDbCommand()
        connStr.ConnectionString = connection
        da.SelectCommand = cmd
        cmd.CommandText = query
        For Each deger In degerler
            parametre_ekle(cmd, deger)
        Next
        cmd.Connection = connStr
        ' The connection opens before the Try, so an open failure reaches the caller with nothing
        ' to close.
        connStr.Open()
        Dim ds As New DataSet()
        Try
            da.Fill(ds, "TABLE1")
        Finally
            connStr.Close()
            cmd.Dispose()
        End Try
        Return ds
    End Function

End Class
