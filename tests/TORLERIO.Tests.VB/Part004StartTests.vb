Imports System.Windows.Forms
Imports TORLERIO_POS

' The forms of every test class live on one thread and the classes share one database: the
' classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' 004 start: the main form's own menu entries open each screen (needs xvfb-run -a and the database).
<Collection("004")>
Public Class Part004StartTests

    ''' <summary>
    ''' Each listed menu entry is clicked on the shown main form, and the test checks that it opened
    ''' one visible MDI child of the paired type, then closes that child before trying the next
    ''' entry.
    ''' </summary>
    <Fact>
    Public Sub AnaMenu_OpensEachScreenFromItsEntry()
        Using ana As New frm_ana()
            ' This user name marks the rows the screens write, so the cleanup below can find and
            ' delete them by tbMusteri.sKullaniciAdi.
            ana.kullanici = "T004TEST"
            ana.Show()
            ' Each pair ties a menu item to the form type its click must open; adding a pair here
            ' extends the check to another entry.
            Dim girisler As New List(Of Tuple(Of ToolStripMenuItem, Type)) From {
                Tuple.Create(ana.mnuStokListeFiyat, GetType(frm_stok_liste_fiyat)),
                Tuple.Create(ana.mnuStok_Zeka, GetType(frm_stok)),
                Tuple.Create(ana.mnuStokKartKisa, GetType(frm_stok_kart_kisa)),
                Tuple.Create(ana.mnuMusteriListe, GetType(frm_musteri_liste)),
                Tuple.Create(ana.mnuMusteriKart, GetType(frm_musteri_kart)),
                Tuple.Create(ana.mnuTbSinif, GetType(frm_tbSinif)),
                Tuple.Create(ana.mnuYazarKasa, GetType(AppYazarKasa)),
                Tuple.Create(ana.mnuSistemBilgisi, GetType(BARKOD_INSTALL.Form2)),
                Tuple.Create(ana.mnuFirmaListe, GetType(Global.TORLERIO.frm_firma_liste_yeni)),
                Tuple.Create(ana.mnuCariHareketler, GetType(Global.TORLERIO.frm_cari_hareketler_detayli)),
                Tuple.Create(ana.mnuFaturaKalemleriSilinen, GetType(Global.TORLERIO.frm_fatura_kalemleri_silinen)),
                Tuple.Create(ana.mnuStokKarlilik, GetType(Global.TORLERIO.frm_stok_karlilik_analizli)),
                Tuple.Create(ana.mnuMizan, GetType(Global.TORLERIO.frm_tbMizan)),
                Tuple.Create(ana.mnuMuhasebeEntegreToplu, GetType(Global.TORLERIO.frm_tbMuhasebe_Entegre_Toplu)),
                Tuple.Create(ana.mnuStokMuhasebeEntegrasyon, GetType(Global.TORLERIO.frm_tbStokMuhasebeEntegrasyon))}
            For Each g In girisler
                g.Item1.PerformClick()
                ' Single fails if the click opened no child or if an earlier child is still open,
                ' so the Close at the end of each pass is what lets the next entry's check hold.
                Dim acilan = ana.MdiChildren.Single()
                Assert.IsType(g.Item2, acilan)
                Assert.True(acilan.Visible)
                acilan.Close()
            Next
        End Using
        ' "Yeni Müşteri" saves the new customer when it opens
        For Each t In {"tbMusteriSinifi", "tbMusteriKredisi", "tbMusteriKefil1", "tbMusteriKefil2", "tbMusteriNufusu"}
            ' The dependent customer tables are cleared first because they find their rows through
            ' tbMusteri; deleting tbMusteri first would empty the subquery and leave these rows
            ' behind.
            Calistir("DELETE FROM " & t & " WHERE nMusteriID IN (SELECT nMusteriID FROM tbMusteri WHERE sKullaniciAdi = 'T004TEST')")
        Next
        ' Runs through Part004Veri.Calistir on the same connection the forms use.
        Calistir("DELETE FROM tbMusteri WHERE sKullaniciAdi = 'T004TEST'")
    End Sub

End Class
