Partial Public Class frm_tbSinif
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Seeds tbSSinif5 with a fixed product-group tree, then links every row to its parent by ID.
    ''' Each insert writes only the row's own code (sSinifKodu), its description and its parent's
    ''' code (sUstSinifKodu). ParentID is not set by any insert; only the UPDATE at the end fills
    ''' it. Parents are therefore looked up after every row exists, and the order of the inserts has
    ''' no effect on the links. Each statement goes through sorgula_Decimal(sorgu_query(...)) on its
    ''' own, and the method opens no transaction around them, so rows inserted before a failing
    ''' statement stay in the table. Nothing here checks whether the codes already exist. Unless the
    ''' table itself rejects duplicate codes, a second run adds a second row for every code, and the
    ''' final UPDATE then meets the uniqueness rule described there.
    ''' </summary>
    Private Sub tbSinifAgaciOlustur()
        ' Only the three columns named in the list receive values. ID is never written here, yet
        ' the closing UPDATE reads it as the number a child copies into ParentID, so each row's ID
        ' has to come from the table itself. The two VB literals joined with & form one statement,
        ' and the space that ends the first literal keeps the table name apart from the column
        ' list.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('1        ',	'SEBZE VE MEYVELER'	,'ANA')"))
        ' Own codes are padded with trailing spaces to nine characters: '1' has eight spaces after
        ' it and '1.1' has six. Parent codes are mostly written without padding, like '1' here.
        ' SQL Server ignores trailing spaces when it compares strings with =, so the padded '1
        ' ' and the bare '1' match in the UPDATE. Leading spaces, or spaces inside a code, would
        ' break the match.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('1.1      ',	'SEBZELER',		    '1')"))
        ' Every value is spliced into the SQL text as a quoted literal. A description that
        ' contains an apostrophe would end the literal early and break the statement, so any such
        ' character in a new row has to be written twice.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('1.2      ',	'MEYVELER',		    '1')"))
        ' Group 2 has thirty-seven direct children, '2.1' to '2.37', so the next free sibling code
        ' here is '2.38'. The tabs and spaces between the quoted values are only SQL whitespace.
        ' The spaces inside the quotes are part of the value sent.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2        ',	'GIDA',			    'ANA')"))
        ' None of the string literals has an N prefix. SQL Server therefore reads them as
        ' non-Unicode text in the database's code page. Letters such as İ, Ş, Ğ, Ç, Ö and Ü in
        ' these descriptions survive only when that code page contains them.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1      ',	'BAKLİYAT',		    '2')"))
        ' This is the third level: '2.1.1' names '2.1', not '2', as its parent. Each level adds
        ' one dotted segment.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1.1    ',	'BULGURLAR',	    '2.1')"))
        ' Nothing checks that a row's own code starts with its parent's code. The UPDATE reads
        ' only the third value, so a row coded '2.1.8' that named '2.2' would hang under '2.2',
        ' and a row coded '2.1.9' naming '2.1' would join this branch even with '2.1.8' absent.
        ' The dotted prefix and the parent column have to be kept in step by hand.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1.2    ',	'PİRİNÇLER',		'2.1')"))
        ' Own codes must stay distinct. If two rows were both coded '2.1.3', any child naming
        ' '2.1.3' would make the subquery in the UPDATE return two IDs. That error stops the whole
        ' statement, so no row at all would get its ParentID, not only the rows under the
        ' duplicate.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1.3    ',	'MERCİMEKLER',		'2.1')"))
        ' Spaces inside a description, as in 'KURU FASULYELER', are stored as written and play no
        ' part in linking. Only sSinifKodu and sUstSinifKodu are compared, so a description may
        ' hold any spacing or wording without changing the tree.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1.4    ',	'KURU FASULYELER',	'2.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1.5    ',	'NOHUTLAR',		    '2.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1.6    ',	'BUĞDAYLAR',		'2.1')"))
        ' '2.1.7' is the last child of '2.1', so a new sibling would be '2.1.8'. Written as
        ' '2.1.8' with four trailing spaces it keeps the nine-character layout. In text order it
        ' falls between '2.1.7' and '2.10', because '2.1.8' and '2.10' first differ at the fourth
        ' character, a dot against a zero.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.1.7    ',	'MISIRLAR',		    '2.1')"))
        ' Rows appear in text order of their codes, not numeric order. '2.10' follows '2.1.7', and
        ' '2.2' comes only after the whole '2.19' branch. A listing sorted on sSinifKodu shows the
        ' same sequence: 2.1, 2.10, 2.11, …, 2.19, 2.2, 2.20, …, 2.29, 2.3, 2.30, and so on.
        ' Because ParentID is set only after all rows exist, moving a block in this list does not
        ' change the resulting tree.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.10     ',	'TUZ-BAHARAT VE HARÇLAR','2')"))
        ' Codes are compared as text, so '2.10' and '2.1' are different parents even though 2.10
        ' and 2.1 are equal as numbers. If this row named '2.1' by mistake, the UPDATE would give
        ' it the ID of the '2.1' row. It would then sit among that group's seven children instead
        ' of here.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.10.1   ',	'TUZLAR',		    '2.10')"))
        ' Each child's third value repeats its parent's own code without the padding. Renaming a
        ' group therefore means finding every literal that names the old code, here the three
        ' children of '2.10', and changing them too. Any row left behind finds no match and gets
        ' ParentID 1.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.10.2   ',	'BAHARATLAR',		'2.10')"))
        ' '2.10' ends with three children, '2.10.1' to '2.10.3', and the next would be '2.10.4'. A
        ' row's ParentID depends only on its own third value. Adding a sibling never alters the
        ' links of rows already listed.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.10.3   ',	'HARÇLAR',		    '2.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11     ',	'KAHVALTILIKLAR',	'2')"))
        ' Inside the VB double-quoted string the apostrophes are ordinary characters. They reach
        ' SQL Server as the delimiters of each value. VB reads an apostrophe as the start of a
        ' comment only outside a string, so these lines are not cut short.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.1   ',	'BALLAR',		'2.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.2   ',	'REÇELLER',		'2.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.3   ',	'HELVALAR',		'2.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.3.1 ',	'KAGIT HELVALAR',	'2.11.3')"))
        ' This row shares the parent '2.11.3' with the row above. Siblings are told apart only by
        ' the last segment of the code.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.3.2 ',	'DONDURMA KULAHI',	'2.11.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.4   ',	'TAHİNLER',		'2.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.5   ',	'PEKMEZLER',		'2.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.6   ',	'KREM ÇİKOLATALAR',	'2.11')"))
        ' A child needs only its parent's code. The description 'FINDIK EZMELERİ' takes no part in
        ' linking. Changing or correcting any description in this list leaves every ParentID
        ' exactly as it was.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.7   ',	'FINDIK EZMELERİ','2.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.8   ',	'HUBUBAT ÜRÜNLERİ VE MUSLİLER','2.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.11.9   ',	'MARMELATLAR','2.11')"))
        ' '2.12' has seven children, '2.12.1' to '2.12.7', all leaves. Its own parent is written
        ' as the bare '2'. In the UPDATE that text finds the row stored as '2' with eight trailing
        ' spaces, and that row's ID becomes the ParentID of '2.12'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12     ',	'TATLI VE HAMURİŞLERİ','2')"))
        ' All seven children of '2.12' carry the identical third value '2.12'. The UPDATE
        ' therefore writes the same ParentID into each of them, and the group's children are
        ' exactly the rows whose third value is '2.12'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12.1   ',	'TOZ TATLILAR','2.12')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12.2   ',	'HAMUR VE PASTA MALZEMELERİ','2.12')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12.3   ',	'HAZIR TATLILAR','2.12')"))
        ' This description repeats the one on '2.12.2'. Descriptions are not keys: the UPDATE, and
        ' any lookup by code, tells the two rows apart only through sSinifKodu. '2.12.3' and
        ' '2.12.5' follow the same pattern.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12.4   ',	'HAMUR VE PASTA MALZEMELERİ','2.12')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12.5   ',	'HAZIR TATLILAR','2.12')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12.6   ',	'POAÇA VE HAZIR PASTALAR','2.12')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.12.7   ',	'TOZ PUDİNGLER','2.12')"))
        ' '2.13' and its five children keep the plain two-level shape: the group names '2' and
        ' each child names '2.13'. A new child would be '2.13.6', padded with three spaces like
        ' its siblings.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.13     ',	'UN VE UNLU MAMULLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.13.1   ',	'EKMEKLER','2.13')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.13.2   ',	'UNLAR','2.13')"))
        ' Deleting a group row such as '2.13' would not delete its children. They would still name
        ' '2.13', the subquery in the UPDATE would return no row for that code, and ISNULL would
        ' give each of them ParentID 1 instead of the group's ID.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.13.3   ',	'GALETALAR','2.13')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.13.4   ',	'GRISSINILER','2.13')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.13.5   ',	'MISIR UNLARI','2.13')"))
        ' '2.14' has four leaf children. Its description shares the words 'BİTKİSEL ÇAYLAR' with
        ' its child '2.14.4'. Only exact matches on code count, so that overlap has no effect on
        ' any link.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.14     ',	'ÇAY VE BİTKİSEL ÇAYLAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.14.1   ',	'DÖKME ÇAYLAR','2.14')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.14.2   ',	'BARDAK POŞETLER','2.14')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.14.3   ',	'DEMLİK POŞETLER','2.14')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.14.4   ',	'BİTKİSEL ÇAYLAR','2.14')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.15     ',	'KAHVELER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.15.1   ',	'TÜRK KAHVELERİ','2.15')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.15.2   ',	'TEK İÇİMLİK KAHVELER','2.15')"))
        ' '2.15.3' has the same description, 'KAHVELER', as its parent '2.15'. Anything that
        ' picked a group by description alone would find two candidates on different levels. The
        ' UPDATE does not, because it matches the third value '2.15' only against sSinifKodu.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.15.3   ',	'KAHVELER','2.15')"))
        ' '2.16' and '2.17' each have three leaf children numbered 1 to 3. The next free codes
        ' would be '2.16.4' and '2.17.4', each naming its own group as parent.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.16     ',	'ŞEKERLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.16.1   ',	'TOZ ŞEKERLER','2.16')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.16.2   ',	'KÜP ŞEKERLER','2.16')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.16.3   ',	'DİĞER ŞEKERLER','2.16')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.17     ',	'TURŞULAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.17.1   ',	'TURŞU ACIK TARTILI','2.17')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.17.2   ',	'TURŞU KONSERVE','2.17')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.17.3   ',	'TURŞU KURLAR','2.17')"))
        ' '2.18' has eight children, '2.18.1' to '2.18.8'. Two of them, '2.18.2' and '2.18.3',
        ' have children of their own, so a group can be both a child and a parent in the same
        ' branch.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18     ',	'KONSERVE VE SALÇALAR','2')"))
        ' '2.18.1' is a leaf, while '2.18.2' and '2.18.3' below are parents. Whether a group is a
        ' leaf depends only on whether some other row names its code. Nothing in the group's own
        ' INSERT marks it either way.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.1   ',	'HAZIR YEMEK VE KONSERVELER','2.18')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.2   ',	'SALÇALAR','2.18')"))
        ' Here the parent code is padded to ten characters, while the next row writes the same
        ' parent as '2.18.2'. Under SQL Server's trailing-blank rule for =, both forms match the
        ' single row '2.18.2   '.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.2.1 ',	'DOMATES SALÇALARI','2.18.2    ')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.2.2 ',	'BİBER SALÇALARI','2.18.2')"))
        ' '2.18.3' carries the same description as '2.18.2', and its children carry the same
        ' descriptions as that branch. Only the codes keep the two subtrees apart, so each child
        ' must name its own parent code, '2.18.2' or '2.18.3'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.3   ',	'SALÇALAR','2.18')"))
        ' The children of '2.18.3' name '2.18.3', not '2.18.2'. If one of them named '2.18.2', the
        ' UPDATE would place it under the other 'SALÇALAR' group. Because the descriptions match
        ' that branch word for word, the tree would look unchanged by name, yet one branch would
        ' hold three children and the other one.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.3.1 ',	'DOMATES SALÇALARI','2.18.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.3.2 ',	'BİBER SALÇALARI','2.18.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.4   ',	'DENİZ ÜRÜNLERİ KONSERVESİ','2.18')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.5   ',	'SİRKELER','2.18')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.6   ',	'LİMON SUYU VE SOSLARI','2.18')"))
        ' '2.18.5' and '2.18.7' both read 'SİRKELER' and both sit under '2.18'. They are still two
        ' rows with two codes. Each receives the ID of '2.18' as ParentID, so the group ends up
        ' with two children of the same description.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.7   ',	'SİRKELER','2.18')"))
        ' '2.18.8' closes group '2.18' with eight direct children and four grandchildren, two
        ' under '2.18.2' and two under '2.18.3'. A ninth child would be '2.18.9'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.18.8   ',	'SALGAM SULARI','2.18')"))
        ' '2.19' has two leaf children and is the last group whose code begins with '2.1'. In text
        ' order its children end that run, and '2.2' follows directly after them.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.19     ',	'SOSLAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.19.1   ',	'HAZIR SOSLAR','2.19')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.19.2   ',	'SALATA SOSLARI','2.19')"))
        ' '2.2' is inserted after '2.19' because of text ordering. The position does not matter,
        ' because linking happens after the last insert.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.2      ',	'ÇORBALAR','2')"))
        ' A row naming '2.2' matches only the row stored as '2.2' with padding, never '2.20' or
        ' '2.21'. Trailing spaces are ignored in the comparison, but an extra or missing digit is
        ' not. The four children '2.2.1' to '2.2.4' therefore stay in this branch.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.2.1    ',	'HAZIR ÇORBALAR','2.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.2.2    ',	'YÖRESEL ÇORBALAR','2.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.2.3    ',	'ÇABUK ÇORBALAR','2.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.2.4    ',	'TARHANALAR','2.2')"))
        ' '2.20' opens the groups '2.20' to '2.29'. In text order they all come after the '2.2'
        ' branch and before '2.3'. '2.20' has three leaf children.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.20     ',	'BİSKÜVİ-KRAKER VE GOFRELER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.20.1   ',	'BİSKÜVİLER','2.20')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.20.2   ',	'KRAKELER','2.20')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.20.3   ',	'GOFRETLER','2.20')"))
        ' '2.21' has four leaf children, '2.21.1' to '2.21.4'. In the UPDATE each of them looks up
        ' '2.21' and finds the same row, so all four ParentID values come out equal.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.21     ',	'CİPS VE ÇEREZLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.21.1   ',	'KURUYEMİŞ','2.21')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.21.2   ',	'AÇIK KURUYEMİŞ','2.21')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.21.3   ',	'CİPS','2.21')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.21.4   ',	'MISIR GEVREĞİ','2.21')"))
        ' '2.22' has six leaf children, so the next would be '2.22.7'. Siblings need not be
        ' inserted next to each other. A '2.22.7' added at the end of the method, before the
        ' UPDATE, would still be linked under '2.22'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.22     ',	'ÇİKOLATA VE KEKLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.22.1   ',	'KEKLER','2.22')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.22.2   ',	'BAR VE KAPLAMALAR','2.22')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.22.3   ',	'TABLET ÇİKOLATALAR','2.22')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.22.4   ',	'KARE ÇİKOLATALAR','2.22')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.22.5   ',	'İKRAMLIK BAYRAMLIK','2.22')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.22.6   ',	'TATLANDIRICILAR','2.22')"))
        ' '2.23' has three children. Two of them, '2.23.2' and '2.23.3', begin with 'ŞEKERLER',
        ' the whole description of group '2.16'. The branches stay apart because each child names
        ' its parent by code.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.23     ',	'SAKIZ VE ŞEKERLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.23.1   ',	'SAKIZLAR','2.23')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.23.2   ',	'ŞEKERLER ÇOCUK','2.23')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.23.3   ',	'ŞEKERLER BAYRAMLIK','2.23')"))
        ' '2.24' has two leaf children. A small group is linked exactly like a large one: its
        ' children are the rows that name its code, and no count of children is stored or checked
        ' anywhere in this method.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.24     ',	'ŞEKERLEMELER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.24.1   ',	'LOKUMLAR','2.24')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.24.2   ',	'DİĞER ŞEKERLEMELER','2.24')"))
        ' This parent code is padded to ten characters, unlike the bare '2' on the other children
        ' of group 2. Trailing spaces are ignored in the comparison, so it still links to the row
        ' '2        '.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.25     ',	'DONDURMALAR','2         ')"))
        ' Same rule as above: '2.25      ' with trailing spaces matches the row '2.25     ', so
        ' this row and its siblings written as '2.25' share one parent.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.25.1   ',	'KAP DONDURMALAR','2.25      ')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.25.2   ',	'BUZ','2.25')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.25.3   ',	'TEK DONDURMA','2.25')"))
        ' '2.25' ends with four children, '2.25.1' to '2.25.4'. The next would be '2.25.5', and
        ' its parent may be written bare or padded with trailing spaces, as its siblings already
        ' are.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.25.4   ',	'TOZ DONDURMA','2.25')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.26     ',	'GÜNLÜK ŞARKÜTERİ','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.26.1   ',	'HAZIR YUFKA','2.26')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.26.2   ',	'PAKET MANTAR','2.26')"))
        ' 'BAKLAVALIK VE BÖREKLİK YUFKALAR' has 31 characters, among the longest descriptions in
        ' this list. The sAciklama column must hold at least that many characters for the full
        ' text to be kept.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.26.3   ',	'BAKLAVALIK VE BÖREKLİK YUFKALAR','2.26')"))
        ' '2.27' has nine children, '2.27.1' to '2.27.9'. A tenth would be '2.27.10'. In text
        ' order it would sit between '2.27.1' and '2.27.2', in the same way that '2.34.10' is
        ' placed further down.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27     ',	'PEYNİRLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.1   ',	'BEYAZ PEYNİR AÇIK','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.2   ',	'BEYAZ PEYNİR PAKET','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.3   ',	'KAŞAR PEYNİR AÇIK','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.4   ',	'KAŞAR PEYNİR PAKET','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.5   ',	'ERİTME PEYNİR','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.6   ',	'ÖZEL PEYNİRLER','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.7   ',	'LOR PEYNİR AÇIK','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.8   ',	'LOR PEYNİR PAKET','2.27')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.27.9   ',	'TEL PEYNİR','2.27')"))
        ' '2.28' has three leaf children. Like every direct child of group 2 in this list, it
        ' reaches group 2 through the code '2', bare or padded, and never through that group's
        ' description 'GIDA'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.28     ',	'SÜTLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.28.1   ',	'ŞİŞE SÜTLER','2.28')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.28.2   ',	'TETRAPAK SÜTLER','2.28')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.28.3   ',	'AROMALI SÜTLER','2.28')"))
        ' '2.29' has seven children, '2.29.1' to '2.29.7', and the next would be '2.29.8'. Its
        ' last child is the last row whose code starts with '2.2'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29     ',	'YOĞURT VE AYRANLAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29.1   ',	'KÖY TİPİ YOĞURTLAR','2.29')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29.2   ',	'TAVA YOĞURTLAR','2.29')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29.3   ',	'YOĞURTLAR','2.29')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29.4   ',	'MEYVELİ YOĞURTLAR','2.29')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29.5   ',	'AYRANLAR','2.29')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29.6   ',	'KEFİRLER','2.29')"))
        ' '2.29.6' and '2.29.7' have the same description. Each is still a separate row under
        ' '2.29' with its own code.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.29.7   ',	'KEFİRLER','2.29')"))
        ' '2.3' follows the whole '2.2x' run because text comparison stops at the first differing
        ' character. '2.29.7' and '2.3' differ at the third character, where '2' comes before '3'.
        ' '2.3' has five leaf children.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.3      ',	'BULYONLAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.3.1    ',	'TAVUK BULYONLAR','2.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.3.2    ',	'ET BULYONLAR','2.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.3.3    ',	'ET TOZ BULYONLAR','2.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.3.4    ',	'TAVUK TOZ BULYONLAR','2.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.3.5    ',	'SIVI BULYONLAR','2.3')"))
        ' '2.30' appears after '2.3.5' because text sorting compares character by character:
        ' '2.3.' and '2.30' first differ at the fourth character, where '.' sorts before '0'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.30     ',	'YUMURTALAR','2')"))
        ' '2.30' has three leaf children, '2.30.1' to '2.30.3'. They name '2.30'. Naming '2.3'
        ' instead would move them to the five-child '2.3' group, because the two codes differ by a
        ' whole character.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.30.1   ',	'GÜNLÜK YUMURTALAR','2.30')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.30.2   ',	'OMEGALI YUMURTALAR','2.30')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.30.3   ',	'BILDIRCIN YUMURTASI','2.30')"))
        ' '2.31' has five leaf children. Pairs with near-identical descriptions, such as 'SİYAH
        ' ZEYTİN AÇIK' and 'SİYAH ZEYTİN PAKET', need no special handling, since only their
        ' distinct codes take part in linking.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.31     ',	'ZEYTİNLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.31.1   ',	'SİYAH ZEYTİN AÇIK','2.31')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.31.2   ',	'SİYAH ZEYTİN PAKET','2.31')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.31.3   ',	'YEŞİL ZEYTİN AÇIK','2.31')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.31.4   ',	'YEŞİL ZEYTİN PAKET','2.31')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.31.5   ',	'ZEYTİN EZME','2.31')"))
        ' '2.32' has three leaf children, '2.32.1' to '2.32.3'. A new one would be '2.32.4',
        ' naming '2.32' in its third value.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.32     ',	'DONDURULUMUŞ GIDA','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.32.1   ',	'DONDURULMUŞ HAMURİŞİ','2.32')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.32.2   ',	'DONDURULMUS SEBZE','2.32')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.32.3   ',	'DONDURULMUŞ ET ÜRÜNLERİ','2.32')"))
        ' '2.33' has four leaf children. Renaming this group's code would need the same change in
        ' the third value of all four. Otherwise the UPDATE finds no row for them and sets their
        ' ParentID to 1.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.33     ',	'TEREYAĞ VE MARGARİNLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.33.1   ',	'PAKET TEREYAĞLAR','2.33')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.33.2   ',	'KASE TEREYAĞLAR','2.33')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.33.3   ',	'PAKET MARGARİNLER','2.33')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.33.4   ',	'KASE MARGARİNLER','2.33')"))
        ' '2.34' has twelve direct children, more than any other group whose code contains a dot.
        ' All twelve name '2.34', so all twelve receive the same ParentID.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34     ',	'İÇECEKLER','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.1   ',	'SULAR','2.34')"))
        ' Sibling numbers above nine sort among the ones. '2.34.10', '2.34.11' and '2.34.12' come
        ' straight after '2.34.1' and before '2.34.2'. Group '2.34' has twelve children, so the
        ' next sibling code would be '2.34.13'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.10  ',	'KONSANTRE VE ŞURUPLAR','2.34')"))
        ' '2.34.11' sorts after '2.34.10' and before '2.34.12'. The two-digit segments share their
        ' first digit, '1', and are then ordered by their second digit.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.11  ',	'TOZ İÇECEKLER','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.12  ',	'MEYVELİ ÇOCUK İÇECEKLER','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.2   ',	'MADEN SULARI','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.3   ',	'AROMALI MADEN SULARI','2.34')"))
        ' From '2.34.2' on, the children of '2.34' follow plain numeric order again, up to
        ' '2.34.9', since their last segments are single digits.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.4   ',	'SİYAH KOLALAR','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.5   ',	'SARI KOLALAR','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.6   ',	'GAZOZLAR','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.7   ',	'MEYVE SULARI','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.8   ',	'ENEJİ VE SPORCU İÇECEKLERİ','2.34')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.34.9   ',	'ORGANİK İÇECEKLER','2.34')"))
        ' '2.35' has four leaf children. Groups '2.26', '2.35' and '2.36' all have 'ŞARKÜTERİ' in
        ' their descriptions. The UPDATE never compares descriptions, so similar names cannot move
        ' a row into the wrong group.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.35     ',	'ŞARKÜTERİ','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.35.1   ',	'DANA ETLERİ','2.35')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.35.2   ',	'KUZU ETLERİ','2.35')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.35.3   ',	'TAVUK ETLERİ','2.35')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.35.4   ',	'HİNDİ ETLERİ','2.35')"))
        ' '2.36' has eight direct children, '2.36.1' to '2.36.8', and two grandchildren under
        ' '2.36.7'. A ninth child would be '2.36.9'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36     ',	'ŞARKÜTERİ ET PAKET','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.1   ',	'AÇIK SUCUKLAR','2.36')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.2   ',	'PAKET SUCUKLAR','2.36')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.3   ',	'SALAMLAR','2.36')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.4   ',	'SOSİSLER','2.36')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.5   ',	'KAVURMALAR','2.36')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.6   ',	'JAMBONLAR','2.36')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.7   ',	'PASTIRMALAR','2.36')"))
        ' '2.36.7' is both a child of '2.36' and the parent of the two rows here. Its own row sits
        ' just above, but it would link the same way if inserted after them.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.7.1 ',	'AÇIK PASTIRMALAR TARTILI','2.36.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.7.2 ',	'PAKET PASTIRMALAR','2.36.7')"))
        ' '2.36.8' comes after the whole '2.36.7' subtree, so in text order a branch is listed in
        ' full before the next sibling. Its parent is '2.36', one level above the two rows just
        ' before it.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.36.8   ',	'BURGERLER','2.36')"))
        ' '2.37' gets no children. A group can be a leaf at any level, as with '2.6', '2.7' and
        ' '2.8' below and '5.8' later.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.37     ',	'KURUTULMUŞ SEBZE MEYVE','2')"))
        ' '2.4' is inserted after '2.37' only because of text order. Numerically it is the fourth
        ' child of group 2.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.4      ',	'MAKARNALAR','2')"))
        ' The child '2.4.1' has the same description as its parent '2.4'. They remain separate
        ' rows with separate codes, and the child's ParentID will be the ID of '2.4'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.4.1    ',	'MAKARNALAR','2.4')"))
        ' '2.4' has three children, '2.4.1' to '2.4.3'. A new one would be '2.4.4', which still
        ' sorts before '2.5'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.4.2    ',	'ÖZEL MAKARNALAR','2.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.4.3    ',	'DÖKME MAKARNALAR','2.4')"))
        ' '2.5' has three leaf children, '2.5.1' to '2.5.3'. Each names '2.5', so in the UPDATE
        ' they all receive the ID of the row stored as '2.5' with six trailing spaces.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.5      ',	'KETÇAPLAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.5.1    ',	'ACILI KETÇEPLAR','2.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.5.2    ',	'TATLI KETÇAPLAR','2.5')"))
        ' The '+' in this description lies inside the quotes. It is a character of the value, not
        ' the SQL string operator. The same holds for the hyphens in descriptions such as
        ' 'TUZ-BAHARAT VE HARÇLAR'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.5.3    ',	'KETÇAP+MAYONEZ İKİZ','2.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.6      ',	'MAYONEZLER','2')"))
        ' '2.6', '2.7' and '2.8' have no children. They link straight to '2' and stay leaves.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.7      ',	'HARDALLAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.8      ',	'İRMİKLER','2')"))
        ' '2.9' has six leaf children, and its branch is the last part of group 2 here. Group 2
        ' thus has thirty-seven direct children. Thirty-three of them have children of their own,
        ' and four, '2.37', '2.6', '2.7' and '2.8', have none.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.9      ',	'SIVI YAĞLAR','2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.9.1    ',	'AYÇİÇEK YAĞLARI','2.9')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.9.2    ',	'MISIR YAĞLARI','2.9')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.9.3    ',	'ZEYTİN YAĞLARI','2.9')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.9.4    ',	'FINDIK YAĞLARI','2.9')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.9.5    ',	'KANOLA YAĞLARI','2.9')"))
        ' '2.9.6' is the last row of group 2. The next statement starts group 3, which names 'ANA'
        ' as its parent in the same way as groups 1 and 2.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('2.9.6    ',	'SOYA YAĞLARI','2.9')"))
        ' Group 3 has ten direct children, '3.1' to '3.10', so the next free sibling would be
        ' '3.11'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3        ',	'TEMİZLİK ÜRÜNLERİ','ANA')"))
        ' '3.1' is the first child of group 3 and the parent of ten leaves. A new one would be
        ' '3.1.11'. In text order it would follow '3.1.10' and come before '3.1.2'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1      ',	'EV TEMİZLEYİCİLER','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.1    ',	'AYAKKABI BAKIM ÜRÜNLERİ','3.1')"))
        ' '3.1.10' is inserted right after '3.1.1' for the same text-order reason as '2.34.10'.
        ' Group '3.1' has ten children, '3.1.1' to '3.1.10'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.10   ',	'ODA KOKULARI','3.1')"))
        ' '3.1.2' has the same description as '3.1.1'. Only the code separates the two rows.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.2    ',	'AYAKKABI BAKIM ÜRÜNLERİ','3.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.3    ',	'CAM TEMİZLİYİCİLERİ','3.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.4    ',	'HAŞERE ÖLDÜRÜCÜLER','3.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.5    ',	'LEKE ÇIKARICI VE KORUYUCULAR','3.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.6    ',	'TUVALET TEMİZLEYİCİLER','3.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.7    ',	'ÜTÜ SUYU','3.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.8    ',	'AHŞAP TEMİZLEYİCİLER','3.1')"))
        ' '3.1.9' is numerically the ninth child of '3.1'. It is the last row of that branch in
        ' this list, because '3.1.10' was placed right after '3.1.1'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.1.9    ',	'HALI ŞAMPUANLARI','3.1')"))
        ' '3.10' and its nine children, '3.10.1' to '3.10.9', come before '3.2' because of text
        ' order. In the tree they are the tenth child of group 3.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10     ',	'BEBEK ÜRÜNLERİ','3')"))
        ' The nine children of '3.10' use the single-digit segments 1 to 9, so within this branch
        ' text order and numeric order agree. Each names '3.10', not '3.1', and links only to the
        ' group inserted just above.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.1   ',	'BEBEK MAMALARI','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.2   ',	'BEBEK İÇECEKLERİ','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.3   ',	'BEBE BİSKÜVİLERİ','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.4   ',	'BEBEK BEZLERİ','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.5   ',	'BEBEK ŞAMPUANLARI','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.6   ',	'BEBEK YAĞLARI','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.7   ',	'PİŞİK KREMLERİ','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.8   ',	'BEBEK SABUNLARI','3.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.10.9   ',	'BEBEK KOLONYALARI','3.10')"))
        ' '3.2' has seven leaf children, '3.2.1' to '3.2.7', and the next would be '3.2.8'. Its
        ' own parent is written as the bare '3'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2      ',	'EV TEMİZLİK GEREÇLERİ','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2.1    ',	'TEMİZLİK BEZLERİ','3.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2.2    ',	'ELDİVEN','3.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2.3    ',	'TEMİZLİK SETİ','3.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2.4    ',	'TEMİZLİK SÜNGERİ','3.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2.5    ',	'FIRÇA SÜPÜRGE FARAŞ','3.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2.6    ',	'TEMİZLİK TELİ','3.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.2.7    ',	'PASPASLAR','3.2')"))
        ' '3.3' has three leaf children. Their third value '3.3' is matched against the row stored
        ' as '3.3' with six trailing spaces, whose ID each of them receives.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.3      ',	'BULAŞIK YIKAMA ÜRÜNLERİ','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.3.1    ',	'BULAŞIK MAKİNASI ÜRÜNLERİ','3.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.3.2    ',	'ELDE YIKMA ÜRÜNLERİ','3.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.3.3    ',	'KREM DETERJANLAR','3.3')"))
        ' '3.4' has six leaf children, '3.4.1' to '3.4.6'. Their order in the list matches their
        ' numeric order, as it does in every branch whose last segments stay below 10.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.4      ',	'ÇAMAŞIR YIKAMA ÜRÜNLERİ','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.4.1    ',	'MATİK DETERJANLAR','3.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.4.2    ',	'ELDE YIKAMA DETERJANLARI','3.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.4.3    ',	'ÇAMAŞIR SULARI','3.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.4.4    ',	'ÇAMAŞIR YUMUŞATICILAR','3.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.4.5    ',	'JEL ÇAMAŞIR DETERJANLARI','3.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.4.6    ',	'KİREÇ ÖNLEYİCİLER','3.4')"))
        ' '3.5' has three leaf children. The next would be '3.5.4', padded with four spaces to the
        ' nine characters its siblings use.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.5      ',	'GENEL TEMİZLİK MADDELERİ','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.5.1    ',	'MUTFAK TEMİZLEYİCİLER','3.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.5.2    ',	'BANYO TEMİZLEYİCİLER','3.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.5.3    ',	'YÜZEY TEMİZLEYİCİLER','3.5')"))
        ' '3.6' and '3.2' each have seven leaf children. Within group 3 only '3.1', with ten, and
        ' '3.10', with nine, are larger.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6      ',	'SABUNLAR','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6.1    ',	'KATI SABUNLAR BANYO','3.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6.2    ',	'GÜZELLİK SABUNLARI','3.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6.3    ',	'SIVI SABUNLAR','3.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6.4    ',	'ANTİBAKTERİYEL SIVI SABUNLAR','3.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6.5    ',	'ANTİBAKTERİYEL JELLER','3.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6.6    ',	'TOZ SABUNLAR','3.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.6.7    ',	'ARAP SABUNU','3.6')"))
        ' '3.7' has five leaf children, '3.7.1' to '3.7.5'. All five reach '3.7' through the same
        ' lookup, so the five ParentID values written by the UPDATE are equal.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.7      ',	'KAĞIT ÜRÜNLERİ','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.7.1    ',	'TUVALET KAĞITLARI','3.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.7.2    ',	'HAVLU KAĞITLAR','3.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.7.3    ',	'PEÇETELER','3.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.7.4    ',	'KAĞIT MENDİLLER','3.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.7.5    ',	'ISLAK MENDİL VE HAVLULAR','3.7')"))
        ' '3.8' and '3.9' each have two leaf children and close group 3. That group has ten direct
        ' children, and every one of them has children of its own.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.8      ',	'PED VE HASTA BAĞLARI','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.8.1    ',	'HİJYENİK PEDLER','3.8')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.8.2    ',	'HASTA BEZİ','3.8')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.9      ',	'PAMUK VE KULAK ÇUBUKLARI','3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.9.1    ',	'PAMUKLAR','3.9')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('3.9.2    ',	'KULAK ÇUBUKLARI','3.9')"))
        ' Group 4 has eleven direct children, '4.1' to '4.11'. As in groups 2 and 3, '4.10' and
        ' '4.11' appear before '4.2' in this list.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4        ',	'KOZMETİK VE KİŞİSEL BAKIM','ANA')"))
        ' At 33 characters, 'KİŞİSEL SÜS VE MAKYAJ MALZEMELERİ' is the longest description in this
        ' list. The sAciklama column has to hold at least that many characters for the whole text
        ' to be stored.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.1      ',	'KİŞİSEL SÜS VE MAKYAJ MALZEMELERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.1.1    ',	'ASETONLAR','4.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.1.2    ',	'MAKYAJ AKSESUARLARI','4.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.1.3    ',	'MAKYAJ MALZEMELERİ','4.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.1.4    ',	'MAKYAJ PAMUK VE PEDLERİ','4.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.1.5    ',	'SAÇ TARAYICILAR','4.1')"))
        ' '4.10' has four children and '4.11' below it has five. Both come before '4.2' because
        ' '4.10' and '4.2' differ at the third character, where '1' sorts before '2'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.10     ',	'GÜNEŞ BAKIM ÜRÜNLERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.10.1   ',	'GÜNEŞ SÜT VE LOSYONLARI','4.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.10.2   ',	'GÜNEŞ KREMLERİ','4.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.10.3   ',	'GÜNEŞ YAĞLARI','4.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.10.4   ',	'GÜNEŞ SONRASI ÜRÜNLER','4.10')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.11     ',	'KİŞİSEL KOKU ÜRÜNLERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.11.1   ',	'DEODARANTLAR','4.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.11.2   ',	'PARFÜMLER','4.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.11.3   ',	'KOLONYALAR','4.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.11.4   ',	'ROLL-ONLAR','4.11')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.11.5   ',	'STICKLER','4.11')"))
        ' '4.2' has seven direct children, and the first, '4.2.1', has three of its own. This
        ' branch therefore reaches the fourth level.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2      ',	'SAÇ BAKIM ÜRÜNLERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.1    ',	'SAÇ BOYALARI','4.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.1.1  ',	'TÜP BOYALAR','4.2.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.1.2  ',	'SET BOYALAR','4.2.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.1.3  ',	'PEROKSİTLER','4.2.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.2    ',	'SAÇ ŞEKİLLENDİRİCİLER','4.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.3    ',	'SAÇ KREMLERİ','4.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.4    ',	'ŞAMPUANLAR','4.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.5    ',	'SAÇ JÖLELERİ','4.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.6    ',	'SAÇ SPREYLER','4.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.2.7    ',	'SAÇ MASKELERİ','4.2')"))
        ' '4.3' has five leaf children, '4.3.1' to '4.3.5'. The next would be '4.3.6', naming
        ' '4.3' as its parent.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.3      ',	'SAĞLIK ÜRÜNLERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.3.1    ',	'YARDIMCI TIBBI MALZEMELER','4.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.3.2    ',	'AYAK BAKIM ÜRÜNLERİ','4.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.3.3    ',	'GÖĞÜS KORUYUCULAR','4.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.3.4    ',	'İLK YARDIM MALZEMELERİ','4.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.3.5    ',	'PREZERVATİF','4.3')"))
        ' '4.4' has eight leaf children, the largest branch in group 4. The next would be '4.4.9'.
        ' A tenth, '4.4.10', would sort straight after '4.4.1'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4      ',	'TRAŞ MALZEMELERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.1    ',	'TRAŞ BIÇAKLARI','4.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.2    ',	'KULLAN AT GRUBU','4.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.3    ',	'TRAŞ KÖPÜĞÜ','4.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.4    ',	'TRAŞ KREMLERİ','4.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.5    ',	'TRAŞ JELLERİ','4.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.6    ',	'TRAŞ KOLANYALARI','4.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.7    ',	'TRAŞ LOSYONLARI','4.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.4.8    ',	'TRAŞ SABUNLARI','4.4')"))
        ' '4.5' and '4.6' each have two leaf children. New ones would be '4.5.3' and '4.6.3', each
        ' naming its own group code in the third position.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.5      ',	'VÜCUT VE EL BAKIM ÜRÜNLERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.5.1    ',	'VAZELİNLER','4.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.5.2    ',	'VÜCUT VE EL KREMLERİ','4.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.6      ',	'YÜZ BAKIM ÜRÜNLERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.6.1    ',	'DUDAK KORUYUCULAR','4.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.6.2    ',	'YÜZ MASKELERİ','4.6')"))
        ' '4.7' has five leaf children, '4.7.1' to '4.7.5'. All of them name '4.7', which matches
        ' the row stored as '4.7' with six trailing spaces.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.7      ',	'AĞDA VE TÜY DÖKÜCÜLER','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.7.1    ',	'AĞDA BANTLARI','4.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.7.2    ',	'AĞDALAR','4.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.7.3    ',	'TÜY DÖKÜCÜ KREMLER','4.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.7.4    ',	'AĞDA SONRASI','4.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.7.5    ',	'TÜY SARARTICILAR','4.7')"))
        ' '4.8' has six leaf children, '4.8.1' to '4.8.6'. The next would be '4.8.7'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.8      ',	'AĞIZ BAKIM ÜRÜNLERİ','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.8.1    ',	'AĞIZ SULARI','4.8')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.8.2    ',	'DİŞ MACUNLARI','4.8')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.8.3    ',	'DİŞ FIRÇALARI','4.8')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.8.4    ',	'DİŞ PARLATICILAR','4.8')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.8.5    ',	'KÜRDANLAR','4.8')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.8.6    ',	'DİŞ İPLERİ','4.8')"))
        ' '4.9' has two children and ends group 4. That group has eleven direct children, each
        ' with at least two children of its own.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.9      ',	'DUŞ VE BANYO','4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.9.1    ',	'VÜCUT ŞAMPUANLARI','4.9')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('4.9.2    ',	'BANYO LİF VE SÜNGERLERİ','4.9')"))
        ' Group 5 has eight direct children, '5.1' to '5.8', so the next free sibling would be
        ' '5.9'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5        ',	'ZÜCCACİYE VE HIRDAVAT','ANA')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.1      ',	'MUTFAK EŞYA VE GEREÇLERİ','5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.1.1    ',	'PLASTİK MUTFAK EL ALETLERİ','5.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.1.2    ',	'CAM ÜRÜNLER','5.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.1.3    ',	'KAĞIT ÜRÜN SERVİS MALZEMELERİ','5.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.1.4    ',	'PİŞİRME GEREÇLERİ','5.1')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.1.4.1  ',	'PİŞİRME KAĞITLARI','5.1.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.1.4.2  ',	'FIRIN TORBALARI','5.1.4')"))
        ' '5.2' has three leaf children, '5.2.1' to '5.2.3'. The next would be '5.2.4'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.2      ',	'BANYO ÇAMAŞIR GEREÇLERİ','5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.2.1    ',	'ASKI-KILIF VE KANCALAR','5.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.2.2    ',	'ÇAMAŞIR İPLERİ','5.2')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.2.3    ',	'ÜTÜ MASASI VE ÜRÜNLERİ','5.2')"))
        ' '5.3' has five leaf children, '5.3.1' to '5.3.5'. All five name '5.3' and receive its ID
        ' in the UPDATE.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.3      ',	'NALBURİYE VE HIRDAVAT ÜRÜNLERİ','5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.3.1    ',	'BANT YAPIŞTIRICILAR','5.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.3.2    ',	'SIVI YAPIŞTIRICILAR','5.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.3.3    ',	'ÇÖP KOVALARI','5.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.3.4    ',	'ÇÖP POŞETLERİ','5.3')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.3.5    ',	'MANGAL KÖMÜRÜ','5.3')"))
        ' '5.4' has seven leaf children, the largest branch of group 5. The next would be '5.4.8'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4      ',	'GİYİM VE AKSESUAR','5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4.1    ',	'BERE ELDİVEN KAŞKOL VE TAKIMLAR','5.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4.2    ',	'CÜZDAN','5.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4.3    ',	'ÇANTA','5.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4.4    ',	'GÖZLÜK','5.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4.5    ',	'KRAVAT','5.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4.6    ',	'ŞAPKA','5.4')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.4.7    ',	'ŞEMSİYE','5.4')"))
        ' '5.5' has five leaf children, '5.5.1' to '5.5.5'. Their third value is the bare '5.5'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.5      ',	'AYAKKABI TERLİK VE İÇ GİYİM','5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.5.1    ',	'AYAKKABI','5.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.5.2    ',	'TERLİK','5.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.5.3    ',	'ÇAMAŞIR','5.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.5.4    ',	'ÇORAP','5.5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.5.5    ',	'BAYAN İNCE ÇORAP','5.5')"))
        ' '5.6' has six leaf children, '5.6.1' to '5.6.6'. The next would be '5.6.7'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.6      ',	'KIRTASİYE','5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.6.1    ',	'KIRTASİYE KAĞITLARI','5.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.6.2    ',	'KİTAPLAR','5.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.6.3    ',	'YAZI YAZMA ARAÇ VE AKSESUAR','5.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.6.4    ',	'DEFTERLER','5.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.6.5    ',	'GAZETELER','5.6')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.6.6    ',	'KONTÖRLER','5.6')"))
        ' '5.7' has three leaf children. Together with '5.8', group 5 reaches eight direct
        ' children, seven of which are parents.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.7      ',	'ELEKTRİKLİ VE ELEKTRONİK ALETLER','5')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.7.1    ',	'AMPÜLLER','5.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.7.2    ',	'PİLLER','5.7')"))
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.7.3    ',	'ELEKTRİKLİ EV ALETLERİ','5.7')"))
        ' '5.8' has no children and links straight to '5'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('5.8      ',	'OYUNCAK','5')"))
        ' Group 6 has two children, '6.1' and '6.2', neither of which has children of its own.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('6        ',	'TEKEL','ANA')"))
        ' '6.1' and '6.2' are leaves under group 6. As with every child here, their third value
        ' must be the parent's code, '6', not its description.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('6.1      ',	'SİGARALAR','6')"))
        ' Nothing after this point counts inserted rows or checks that each parent code was found.
        ' A row with an unknown parent simply gets ParentID 1 from the UPDATE, and the closing
        ' message is shown just the same.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('6.2      ',	'ÇAKMAK VE KİBRİTLER','6')"))
        ' Group 7 is inserted with no children. Its only link is to 'ANA'.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('7        ',	'RAMAZAN PAKETLERI','ANA')"))
        ' The root row is inserted last, yet every top-level group still finds it. Linking runs
        ' only after this insert. 'ANA' is the code that groups 1 to 7 name as their parent, so
        ' this row must keep exactly that code. Trailing spaces aside, any other spelling leaves
        ' the top-level groups without a match, and the UPDATE gives them the fallback value
        ' described there.
        sorgula_Decimal(sorgu_query("INSERT INTO tbSSinif5 " & _
                                    "                      (sSinifKodu, sAciklama, sUstSinifKodu) VALUES ('ANA      ',	'GRUP AĞACI','')"))
        ' With no WHERE clause, every row of tbSSinif5, including rows not inserted here, gets
        ' ParentID recomputed. For each row the subquery finds the row whose sSinifKodu equals
        ' this row's sUstSinifKodu and returns its ID; for '2.1.1' that is the ID of '2.1'. When
        ' no row matches, ISNULL supplies 1. When two rows share the parent's code, the subquery
        ' returns several values, SQL Server raises an error and the statement changes no row.
        ' READ UNCOMMITTED lets the subquery see rows other sessions have not committed. Each
        ' literal ends in a space, so 'UNCOMMITTED' and 'UPDATE' stay separate words.
        sorgula_Decimal(sorgu_query("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED " & _
                                    "UPDATE    tbSSinif5 " & _
                                    "SET              ParentID = " & _
                                    "                          ISNULL((SELECT     ID " & _
                                    "                            FROM          tbSSinif5 T " & _
                                    "                            WHERE      T.sSinifKodu = tbsSinif5.sUstSinifKodu),1)"))
        ' Reached only after every call above has returned. Both the message text and the caption
        ' are passed through Sorgu_sDil together with sDil.
        DevExpress.XtraEditors.XtraMessageBox.Show(Sorgu_sDil("İşlem Başarıyla Tamamlandı...", sDil), Sorgu_sDil("Dikkat", sDil))
    End Sub

End Class
